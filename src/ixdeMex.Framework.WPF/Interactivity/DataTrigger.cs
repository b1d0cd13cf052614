/*
 * Extends the Blend DataTrigger so its condition is also re-checked when the associated element's
 * Loaded event fires, not only when the binding changes; an associated object that is not a
 * FrameworkElement gets no Loaded hook.
 */
using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity {
  public class DataTrigger : Microsoft.Expression.Interactivity.Core.DataTrigger {
    protected override void OnAttached() {
      base.OnAttached();
      var element = AssociatedObject as FrameworkElement;
      if (element != null) {
        element.Loaded += OnElementLoaded;
      }
    }

    protected override void OnDetaching() {
      base.OnDetaching();
      var element = AssociatedObject as FrameworkElement;
      if (element != null) {
        element.Loaded -= OnElementLoaded;
      }
    }

    private void OnElementLoaded(object sender, RoutedEventArgs e) {
      EvaluateBindingChange(null);
    }
  }
}
