/*
 * Shows coaching content over an element by adding a CoachAdorner to the element's adorner layer
 * once the element has loaded. The adorner's content is bound to this behavior's Content property,
 * so later Content changes reach the adorner without rebuilding it. On detaching, every
 * CoachAdorner on the element is removed from the layer, including any that another behavior
 * instance added.
 */
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Interactivity;
using ixdeMex.Framework.WPF.Controls;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class CoachBehavior : Behavior<FrameworkElement>
    {
        private static DependencyProperty _ContentProperty = DependencyProperty.Register("Content", typeof(object), typeof(CoachBehavior), new FrameworkPropertyMetadata(null));
        private static DependencyProperty _PositionProperty = DependencyProperty.Register("Position", typeof(CoachPosition), typeof(CoachBehavior), new FrameworkPropertyMetadata(CoachPosition.TopCenter));

        public CoachBehavior() : base()
        { }

        public static DependencyProperty ContentProperty => _ContentProperty;
        public object Content
        {
            get { return GetValue(ContentProperty); }
            set { SetValue(ContentProperty, value); }
        }

        public static DependencyProperty PositionProperty => _PositionProperty;
        public CoachPosition Position
        {
            get { return (CoachPosition)GetValue(PositionProperty); }
            set { SetValue(PositionProperty, value); }
        }

        protected override async void OnAttached()
        {
            base.OnAttached();

            // Attaching waits for Loaded because an element not yet in a visual tree has no
            // adorner layer. Without the wait, AttachAdorner would find null and show nothing.
            await AssociatedObject.OnLoadedAsync();

            AttachAdorner();
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();
            DetachAdorner();
        }

        private void AttachAdorner()
        {
            var layer = AdornerLayer.GetAdornerLayer(AssociatedObject);
            // If no adorner layer exists above the element, no adorner is added and attaching is
            // not retried.
            if (layer != null)
            {
                var adorner = new CoachAdorner(AssociatedObject);
                // Binding to the path "Content" with Source set to this behavior keeps the adorner
                // in step with later changes to Content.
                adorner.SetBinding(AdornerContentPresenter.ContentProperty, new Binding("Content") { Source = this });

                layer.Add(adorner);
            }
        }

        private void DetachAdorner()
        {
            var layer = AdornerLayer.GetAdornerLayer(AssociatedObject);
            if (layer != null)
            {
                // GetAdorners returns null when the element has no adorners, which is why the
                // null-conditional operator and the null check are needed.
                var oldCoaches = layer.GetAdorners(AssociatedObject)?.OfType<CoachAdorner>();
                if (oldCoaches != null)
                {
                    foreach (var oldCoach in oldCoaches)
                    {
                        layer.Remove(oldCoach);
                    }
                }
            }
        }
    }
}
