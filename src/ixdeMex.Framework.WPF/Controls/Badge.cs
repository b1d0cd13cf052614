/*
 * A content control that lays a badge element over its content and tracks whether there is any
 * badge to show. OnApplyTemplate finds the template's PART_BadgeContainer. Every arrange pass then
 * gives that element negative margins of half its size, so it straddles its anchor point. Each
 * badge change sets IsBadgeSet and, when a storyboard is given, replays it on that container. If
 * the template lacks the part, neither the margins nor the animation are applied.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Represents a content control with a badge caption element.
    /// </summary>
    public class Badge : ContentControl
    {
        /// <summary>
        /// The name the control template must give the badge element for it to be positioned and
        /// animated.
        /// </summary>
        public const string PART_BadgeContainer = "PART_BadgeContainer";

        /// <summary>
        /// Null until OnApplyTemplate finds the part, and stays null when the template has none.
        /// </summary>
        protected FrameworkElement _BadgeContainer;

        /// <summary>
        /// Initializes a new instance of <see cref="Badge"/> class.
        /// </summary>
        public Badge()
        {
        }


        static Badge()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Badge), new FrameworkPropertyMetadata(typeof(Badge)));
        }


        /// <summary>
        /// AffectsArrange makes each badge change rerun ArrangeOverride, so the container's margins
        /// are recomputed for the new badge size. The property is registered under the name Badge,
        /// while its CLR wrapper is named BadgeContent.
        /// </summary>
        public static readonly DependencyProperty BadgeProperty = DependencyProperty.Register("Badge", typeof(object), typeof(Badge), new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.AffectsArrange,
            (sender, e) => ((Badge)sender).OnBadgeChanged(e.OldValue, e.NewValue)));

        public object BadgeContent
        {
            get { return GetValue(BadgeProperty); }
            set { SetValue(BadgeProperty, value); }
        }


        /// <summary>
        /// Read-only to callers; only OnBadgeChanged writes it, through this private key.
        /// </summary>
        private static readonly DependencyPropertyKey IsBadgeSetPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsBadgeSet), typeof(bool), typeof(Badge), new PropertyMetadata(false));
        public static readonly DependencyProperty IsBadgeSetProperty = IsBadgeSetPropertyKey.DependencyProperty;

        /// <summary>
        /// A string counts as set only when it holds a non-whitespace character, so "" and "  "
        /// give false. Any other non-null value, including 0 or false, gives true. The storyboard
        /// runs on every change, clearing included, but only once the template part exists, so
        /// changes made before the template is applied do not animate.
        /// </summary>
        private void OnBadgeChanged(object oldValue, object newValue)
        {
            IsBadgeSet = newValue is string ? !string.IsNullOrWhiteSpace((string)newValue) : newValue != null;

            if (_BadgeContainer != null && BadgeChangedStoryboard != null)
            {
                _BadgeContainer.BeginStoryboard(BadgeChangedStoryboard);
            }
        }


        public bool IsBadgeSet
        {
            get { return (bool)GetValue(IsBadgeSetProperty); }
            private set { SetValue(IsBadgeSetPropertyKey, value); }
        }


        public static readonly DependencyProperty BadgePlacementProperty = DependencyProperty.Register(nameof(BadgePlacement), typeof(BadgePlacementMode), typeof(Badge), new PropertyMetadata(BadgePlacementMode.TopRight));

        public BadgePlacementMode BadgePlacement
        {
            get { return (BadgePlacementMode)GetValue(BadgePlacementProperty); }
            set { SetValue(BadgePlacementProperty, value); }
        }


        public static readonly DependencyProperty BadgeForegroundProperty = DependencyProperty.Register(nameof(BadgeForeground), typeof(Brush), typeof(Badge), new PropertyMetadata(null));

        public Brush BadgeForeground
        {
            get { return (Brush)GetValue(BadgeForegroundProperty); }
            set { SetValue(BadgeForegroundProperty, value); }
        }


        public static readonly DependencyProperty BadgeBackgroundProperty = DependencyProperty.Register(nameof(BadgeBackground), typeof(Brush), typeof(Badge), new PropertyMetadata(null));

        public Brush BadgeBackground
        {
            get { return (Brush)GetValue(BadgeBackgroundProperty); }
            set { SetValue(BadgeBackgroundProperty, value); }
        }


        public static readonly DependencyProperty BadgeHorizontalOffsetProperty = DependencyProperty.Register(nameof(BadgeHorizontalOffset), typeof(double), typeof(Badge), new FrameworkPropertyMetadata(0.0));

        public double BadgeHorizontalOffset
        {
            get { return (double)GetValue(BadgeHorizontalOffsetProperty); }
            set { SetValue(BadgeHorizontalOffsetProperty, value); }
        }


        public static readonly DependencyProperty BadgeVerticalOffsetProperty = DependencyProperty.Register(nameof(BadgeVerticalOffset), typeof(double), typeof(Badge), new FrameworkPropertyMetadata(0.0));

        public double BadgeVerticalOffset
        {
            get { return (double)GetValue(BadgeVerticalOffsetProperty); }
            set { SetValue(BadgeVerticalOffsetProperty, value); }
        }

        public static readonly DependencyProperty BadgeFontSizeProperty = DependencyProperty.Register(nameof(BadgeFontSize), typeof(double), typeof(Badge), new PropertyMetadata(11.0));

        public double BadgeFontSize
        {
            get { return (double)GetValue(BadgeFontSizeProperty); }
            set { SetValue(BadgeFontSizeProperty, value); }
        }


        public static readonly DependencyProperty BadgeChangedStoryboardProperty = DependencyProperty.Register(nameof(BadgeChangedStoryboard), typeof(System.Windows.Media.Animation.Storyboard), typeof(Badge), new PropertyMetadata(null));

        public System.Windows.Media.Animation.Storyboard BadgeChangedStoryboard
        {
            get { return (System.Windows.Media.Animation.Storyboard)GetValue(BadgeChangedStoryboardProperty); }
            set { SetValue(BadgeChangedStoryboardProperty, value); }
        }


        /// <summary>
        /// Badge changes can animate and arrange can set margins only after this lookup. Applying a
        /// new template looks the part up again.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            _BadgeContainer = GetTemplateChild(PART_BadgeContainer) as FrameworkElement;
        }

        /// <summary>
        /// The content arranges as usual, and the badge container then gets a negative margin of
        /// half its width and height on each side: 20 by 16 gives (-10, -8, -10, -8). Math.Round
        /// rounds halves to even, so a 21-wide container gives -10.5, rounded to -10.
        /// </summary>
        protected override Size ArrangeOverride(Size arrangeBounds)
        {
            var size = base.ArrangeOverride(arrangeBounds);

            if (_BadgeContainer != null)
            {
                var containerSize = GetContainerDesiredSize();
                var left = Math.Round(-containerSize.Width / 2D);
                var top = Math.Round(-containerSize.Height / 2D);

                _BadgeContainer.Margin = new Thickness(left, top, left, top);
            }
            return size;
        }

        /// <summary>
        /// DesiredSize can be zero before the container is measured or while it is collapsed, and
        /// then a finite ActualWidth and ActualHeight are used instead. Both sides are finally
        /// raised to at least MinWidth and MinHeight, so a 0 by 0 container with both minimums at
        /// 16 yields 16 by 16.
        /// </summary>
        private Size GetContainerDesiredSize()
        {
            var desiredSize = _BadgeContainer.DesiredSize;
            if (desiredSize.Width <= 0 || desiredSize.Height <= 0)
            {
                if (!double.IsNaN(_BadgeContainer.ActualWidth) && !double.IsInfinity(_BadgeContainer.ActualWidth) &&
                    !double.IsNaN(_BadgeContainer.ActualHeight) && !double.IsInfinity(_BadgeContainer.ActualHeight))
                    desiredSize = new Size(_BadgeContainer.ActualWidth, _BadgeContainer.ActualHeight);
            }

            desiredSize.Width = Math.Max(desiredSize.Width, _BadgeContainer.MinWidth);
            desiredSize.Height = Math.Max(desiredSize.Height, _BadgeContainer.MinHeight);

            return desiredSize;
        }
    }
}
