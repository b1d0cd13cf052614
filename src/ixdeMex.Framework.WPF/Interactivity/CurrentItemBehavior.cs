/*
 * Tracks which item of an ItemsControl fills the most of its scroll viewer's viewport and writes
 * that item to CurrentItem, which binds two-way by default. After the control loads, ScrollChanged
 * events from its scroll host are throttled, moved back to the dispatcher, and each one starts a
 * search over the generated item containers. The subscription is held in a CompositeDisposable
 * that is cleared on detaching. If the control has no scroll host, nothing is tracked.
 */
using System;
using System.Reactive;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;
using ixdeMex.Framework.WPF.Controls;
using ItemsControl = System.Windows.Controls.ItemsControl;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class CurrentItemBehavior : Behavior<ItemsControl>
    {
        public static readonly DependencyProperty CurrentItemProperty =
            DependencyProperty.Register("CurrentItem", typeof(object), typeof(CurrentItemBehavior),
                new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        private readonly CompositeDisposable _Disposables;

        public CurrentItemBehavior()
        {
            _Disposables = new CompositeDisposable();
        }

        public object CurrentItem
        {
            get { return GetValue(CurrentItemProperty); }
            set { SetValue(CurrentItemProperty, value); }
        }

        protected override async void OnAttached()
        {
            base.OnAttached();

            await AssociatedObject.OnLoadedAsync();

            var host = AssociatedObject;
            var scrollHost = host.GetScrollHost();
            if (scrollHost != null)
            {
                // Throttle passes an event on only after 500 ms with no further scrolling, so a
                // continuous scroll updates CurrentItem once, when it settles. ObserveOnDispatcher
                // is needed because the throttled event arrives off the UI thread, and layout and
                // the dependency property must be touched on it.
                Observable.FromEventPattern<ScrollChangedEventHandler, ScrollChangedEventArgs>(x => scrollHost.ScrollChanged += x, x => scrollHost.ScrollChanged -= x)
                    .Throttle(TimeSpan.FromMilliseconds(500))
                    .ObserveOnDispatcher()
                    .Subscribe(a => UpdateCurrentItem(host, scrollHost))
                    .DisposeWith(_Disposables);
            }
        }

        protected override void OnDetaching()
        {
            base.OnDetaching();

            _Disposables.Clear();
        }

        private void UpdateCurrentItem(ItemsControl host, ScrollViewer scrollHost)
        {
            var currentItem = FindCurrentItem(host, scrollHost);
            // When no container is visible the result is null, and the previous CurrentItem is
            // kept rather than cleared.
            if (currentItem != null)
            {
                CurrentItem = currentItem;
            }
        }

        private object FindCurrentItem(ItemsControl host, ScrollViewer scrollHost)
        {
            // The viewport is expressed in the scroll viewer's own coordinates. Each container's
            // bounds are transformed into the same space, so the intersection area measures how
            // much of that item shows.
            var scrollHostRect = new Rect(0, 0, scrollHost.ActualWidth, scrollHost.ActualHeight);

            object maxVisibleItem = null;
            var maxVisibleArea = 0.0;

            foreach (var item in host.Items)
            {
                // Items with no generated container, such as virtualized ones, or with a hidden
                // container are skipped.
                if (host.ItemContainerGenerator.ContainerFromItem(item) is FrameworkElement container && container.IsVisible)
                {
                    var containerRect = container.TransformToAncestor(scrollHost).TransformBounds(new Rect(0, 0, container.ActualWidth, container.ActualHeight));

                    var intersectionRect = Rect.Intersect(scrollHostRect, containerRect);
                    if (!intersectionRect.IsEmpty)
                    {
                        var intersectionArea = intersectionRect.Width * intersectionRect.Height;

                        // First found intersects more than any below
                        if ((intersectionArea < maxVisibleArea) && (maxVisibleItem != null))
                        {
                            return maxVisibleItem;
                        }

                        maxVisibleItem = item;
                        maxVisibleArea = intersectionArea;
                    }
                }
            }

            // An intersection that only touches an edge has zero area and leads to null here.
            return maxVisibleArea > 0 ? maxVisibleItem : null;
        }
    }
}
