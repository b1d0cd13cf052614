/*
 * Drives a state trigger from the size of the element it is attached to: it recomputes whether it
 * is active when the element loads, whenever the element's rendered size changes, and whenever any
 * of the four bounds changes. All four bounds are dependency properties whose change callbacks run
 * the same evaluation. The size handler is added in OnLoaded and removed in OnUnloaded, so resizes
 * are only tracked between those two calls.
 */
using System;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity {
  public class AdaptiveTrigger : StateTrigger<FrameworkElement> {
    /// <summary>
    /// The defaults of 0 for the minimums and Double.MaxValue for the maximums mean an unset bound
    /// never makes the trigger active, since rendered sizes are never negative or that large.
    /// </summary>
    private static DependencyProperty _MinWidthProperty =
      DependencyProperty.Register("MinWidth", typeof(Double), typeof(AdaptiveTrigger),
                                  new FrameworkPropertyMetadata(0d, (d, e) => ((AdaptiveTrigger)d).EvaluateTrigger()));

    private static DependencyProperty _MinHeightProperty =
      DependencyProperty.Register("MinHeight", typeof(Double), typeof(AdaptiveTrigger),
                                  new FrameworkPropertyMetadata(0d, (d, e) => ((AdaptiveTrigger)d).EvaluateTrigger()));

    private static DependencyProperty _MaxWidthProperty =
      DependencyProperty.Register("MaxWidth", typeof(Double), typeof(AdaptiveTrigger),
                                  new FrameworkPropertyMetadata(Double.MaxValue, (d, e) => ((AdaptiveTrigger)d).EvaluateTrigger()));

    private static DependencyProperty _MaxHeightProperty =
      DependencyProperty.Register("MaxHeight", typeof(Double), typeof(AdaptiveTrigger), new FrameworkPropertyMetadata(Double.MaxValue,
                                                                                                                      (d, e) => ((AdaptiveTrigger)d)
                                                                                                                        .EvaluateTrigger()));

    public static DependencyProperty MinWidthProperty {
      get { return _MinWidthProperty; }
    }
    public double MinWidth {
      get { return (double)GetValue(MinWidthProperty); }
      set { SetValue(MinWidthProperty, value); }
    }
    public static DependencyProperty MinHeightProperty {
      get { return _MinHeightProperty; }
    }
    public double MinHeight {
      get { return (double)GetValue(MinHeightProperty); }
      set { SetValue(MinHeightProperty, value); }
    }
    public static DependencyProperty MaxWidthProperty {
      get { return _MaxWidthProperty; }
    }
    public double MaxWidth {
      get { return (double)GetValue(MaxWidthProperty); }
      set { SetValue(MaxWidthProperty, value); }
    }
    public static DependencyProperty MaxHeightProperty {
      get { return _MaxHeightProperty; }
    }
    public double MaxHeight {
      get { return (double)GetValue(MaxHeightProperty); }
      set { SetValue(MaxHeightProperty, value); }
    }

    /// <summary>
    /// Evaluates once before subscribing, so the state matches the current size without waiting for
    /// the first resize.
    /// </summary>
    protected override void OnLoaded() {
      EvaluateTrigger();
      AssociatedObject.SizeChanged += OnAssociatedObjectSizeChanged;
    }

    protected override void OnUnloaded() {
      AssociatedObject.SizeChanged -= OnAssociatedObjectSizeChanged;
    }

    private void OnAssociatedObjectSizeChanged(object sender, SizeChangedEventArgs e) {
      EvaluateTrigger();
    }

    /// <summary>
    /// Bounds changed before the element loads are skipped by the guard and picked up by the
    /// evaluation in OnLoaded.
    /// </summary>
    private void EvaluateTrigger() {
      if (AssociatedObject != null && AssociatedObject.IsLoaded) {
        // Active when the size falls outside the range: below either minimum, or at or above
        // either maximum. Example: MinWidth 600 with ActualWidth 500 gives true; ActualWidth 600
        // with MaxWidth 800 and default heights gives false.
        IsActive = (AssociatedObject.ActualWidth < MinWidth || AssociatedObject.ActualHeight < MinHeight || AssociatedObject.ActualWidth >= MaxWidth ||
                    AssociatedObject.ActualHeight >= MaxHeight);
      }
    }
  }
}
