/*
 * Overlays the adorned element with one ContentPresenter sized to the element's rendered size, and
 * passes Content on to it.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// An adorner that shows Content over the whole of its adorned element through one
    /// ContentPresenter.
    /// </summary>
    public class AdornerContentPresenter : Adorner
    {
        /// <summary>
        /// AddOwner reuses ContentControl's property, and the callback copies each new value into
        /// _Presenter.Content.
        /// </summary>
        public static readonly DependencyProperty ContentProperty = ContentControl.ContentProperty.AddOwner(typeof(AdornerContentPresenter), new FrameworkPropertyMetadata(null, (d, e) => ((AdornerContentPresenter)d)._Presenter.Content = e.NewValue));

        private readonly ContentPresenter _Presenter;

        public AdornerContentPresenter(UIElement adornedElement)
            : base(adornedElement)
        {
            _Presenter = new ContentPresenter();
            // The presenter must be added as a visual child; VisualChildrenCount and
            // GetVisualChild report it as the only child, whatever index is asked for.
            AddVisualChild(_Presenter);
        }

        public object Content
        {
            get => GetValue(ContentProperty);
            set => SetValue(ContentProperty, value);
        }

        protected override int VisualChildrenCount => 1;

        protected override Visual GetVisualChild(int index) => _Presenter;

        protected override Size MeasureOverride(Size constraint)
        {
            // The constraint is ignored, so a 200 by 30 element gives a 200 by 30 overlay.
            _Presenter.Measure(AdornedElement.RenderSize);
            return AdornedElement.RenderSize;
        }

        protected override Size ArrangeOverride(Size finalSize)
        {
            _Presenter.Arrange(new Rect(finalSize));
            return finalSize;
        }
    }
}
