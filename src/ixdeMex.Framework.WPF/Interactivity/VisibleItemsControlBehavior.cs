/*
 * Hides the item containers of an ItemsControl that lie outside its ScrollViewer's visible area,
 * and restores the rest. On load it finds the ScrollViewer in the control's template and runs one
 * pass. It then reruns the pass on every scroll change and every change to the generated items,
 * and unload removes both handlers. Each pass compares each container's bounds, taken from its
 * visual offset and actual size, with the viewport rectangle.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class VisibleItemsControlBehavior : BehaviorBase<ItemsControl>
    {
        private ScrollViewer _scrollViewer;

        public VisibleItemsControlBehavior()
        {
        }

        /// <summary>
        /// OnLoaded is called when the view attached to the Xaml Behavior has finished loading.
        /// </summary>
        protected override void OnLoaded()
        {
            // Applying the template first lets the search find a ScrollViewer that the template
            // creates.
            AssociatedObject.ApplyTemplate();
            _scrollViewer = TreeHelper.FindChild<ScrollViewer>(AssociatedObject, null);

            // If we found the ScrollViewer, watch for changes
            if (_scrollViewer != null)
            {
                UpdateVisibleItems();
                _scrollViewer.ScrollChanged += OnScrollChanged;
                AssociatedObject.ItemContainerGenerator.ItemsChanged += OnItemsChanged;
            }
        }

        protected override void OnUnloaded()
        {
            if (_scrollViewer != null)
            {
                _scrollViewer.ScrollChanged -= OnScrollChanged;
                AssociatedObject.ItemContainerGenerator.ItemsChanged -= OnItemsChanged;
            }
        }

        private void OnScrollChanged(object sender, ScrollChangedEventArgs e)
        {
            UpdateVisibleItems();
        }

        private void OnItemsChanged(object sender, ItemsChangedEventArgs e)
        {
            UpdateVisibleItems();
        }

        private void UpdateVisibleItems()
        {
            // Example: offsets (0, 200) and a viewport of 300 by 400 give a rect spanning y 200 to
            // 600, so a container at y 650 is hidden.
            var viewport = new Rect(_scrollViewer.HorizontalOffset, _scrollViewer.VerticalOffset, _scrollViewer.ViewportWidth, _scrollViewer.ViewportHeight);
            for (int i = 0; i <= AssociatedObject.Items.Count - 1; i++)
            {
                // Items without a generated container give null and are skipped.
                var element = AssociatedObject.ItemContainerGenerator.ContainerFromIndex(i) as FrameworkElement;
                if (element != null)
                {
                    //Get the offset of the element
                    var offset = VisualTreeHelper.GetOffset(element);
                    //Create the bounds of the element for our comparison
                    var bounds = new Rect(offset.X, offset.Y, element.ActualWidth, element.ActualHeight);

                    if (viewport.IntersectsWith(bounds))
                    {
                        // ClearValue drops the local value, so Visibility returns to its styled or
                        // default value.
                        element.ClearValue(FrameworkElement.VisibilityProperty);
                    }
                    else
                    {
                        // Hidden, not Collapsed, keeps each container's layout size, so offsets
                        // and extent stay stable.
                        element.SetCurrentValue(FrameworkElement.VisibilityProperty, Visibility.Hidden);
                    }
                }
            }
        }
    }
}
