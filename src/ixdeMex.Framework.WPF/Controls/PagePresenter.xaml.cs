/*
 * Shows selected items as pages and moves them horizontally when the selection changes. Items that
 * are not already Page instances get new Page containers, each starting disabled with its own
 * TranslateTransform. On load the selected page is placed without animation. After that,
 * OnSelectionChanged sends each removed page through TransitionOut and each added page through
 * TransitionIn, which either jump the page into place or hand it to a slide or fade animation.
 * Slide distances come from the rendered width of InternalItemsHost, and while that is null no
 * page is moved, enabled or shown.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using System.Windows.Media.Animation;

using ixdeMex.Framework.WPF.Helpers;

namespace ixdeMex.Framework.WPF.Controls
{
    public class PagePresenter : Selector
    {
        private PagePanel _InternalItemsHost;

        /// <summary>
        /// The panel whose rendered width sets the slide distance; the setter only stores a
        /// different reference and raises no change notification.
        /// </summary>
        public PagePanel InternalItemsHost
        {
            get { return _InternalItemsHost; }
            set
            {
                if (_InternalItemsHost != value)
                {
                    _InternalItemsHost = value;
                }
            }
        }

        #region "Properties"

        /// <summary>
        /// Chooses the animation used by TransitionPageWithAnimation; with the default None, even
        /// animated changes jump straight to the end position.
        /// </summary>
        public static readonly DependencyProperty TransitionProperty = DependencyProperty.Register("Transition", typeof(PageTransition), typeof(PagePresenter), new PropertyMetadata(PageTransition.None));

        public PageTransition Transition
        {
            get { return (PageTransition)GetValue(TransitionProperty); }
            set { SetValue(TransitionProperty, value); }
        }

        /// <summary>
        /// When true, selection changes skip animation and pages jump into place whatever
        /// Transition is set to.
        /// </summary>
        public static readonly DependencyProperty DisableAnimationProperty = DependencyProperty.Register("DisableAnimation", typeof(bool), typeof(PagePresenter), new PropertyMetadata(false));

        public bool DisableAnimation
        {
            get { return (bool)GetValue(DisableAnimationProperty); }
            set { SetValue(DisableAnimationProperty, value); }
        }

        #endregion

        #region "Constructors"

        static PagePresenter()
        {
            // Makes the control look up its default style by its own type rather than by
            // Selector's.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(PagePresenter), new FrameworkPropertyMetadata(typeof(PagePresenter)));
        }

        public PagePresenter() : base()
        {
            // OnSelectionChanged ignores changes made before loading, so the page selected at that
            // point is placed here once the control is loaded.
            this.Loaded += new RoutedEventHandler(this.OnLoaded);
        }

        #endregion

        #region "Overridden Methods"

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            // Page items serve as their own containers; any other item is wrapped in a new Page
            // from GetContainerForItemOverride.
            return (item is Page);
        }


        protected override DependencyObject GetContainerForItemOverride()
        {
            return new Page();
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);

            Page page = (Page)element;
            // Each container gets its own TranslateTransform, which the transitions later cast and
            // move along X; the page stays disabled until a transition brings it in.
            page.RenderTransform = new TranslateTransform();
            page.IsEnabled = false;
        }

        #endregion

        #region "Event Raisers"

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            if (SelectedItem is object)
            {
                Page page = GetPageFromItem(RuntimeHelpers.GetObjectValue(SelectedItem));
                // Null old items make TransitionIn place the page instantly, so only the end value
                // 0 is applied.
                TransitionIn(page, null, true, false);
            }
        }

        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            if (this.IsLoaded)
            {
                // With no removed item oldIndex is -1, and with no added item newIndex defaults to
                // 1. Moving from index 0 to index 2 gives goForward true: the old page heads to
                // minus the panel width and the new page enters from plus the width.
                int oldIndex = e.RemovedItems.Count < 1 ? -1 : this.Items.IndexOf(RuntimeHelpers.GetObjectValue(e.RemovedItems[0]));
                int newIndex = e.AddedItems.Count < 1 ? 1 : this.Items.IndexOf(RuntimeHelpers.GetObjectValue(e.AddedItems[0]));
                bool goForward = newIndex > oldIndex;
                bool animate = !DisableAnimation;
                foreach (var item in e.RemovedItems)
                {
                    Page page = GetPageFromItem(RuntimeHelpers.GetObjectValue(item));
                    // Removed pages are sent out before added pages are brought in; each call gets
                    // the other list so TransitionIn can tell whether anything left.
                    TransitionOut(page, e.AddedItems, goForward, animate);
                }

                foreach (var item in e.AddedItems)
                {
                    Page page = GetPageFromItem(RuntimeHelpers.GetObjectValue(item));
                    TransitionIn(page, e.RemovedItems, goForward, animate);
                }
            }
        }

        #endregion

        #region "Control"

        private Page GetPageFromItem(object item)
        {
            // Yields null when the item has no generated Page container, and the transition
            // methods then do nothing.
            return this.ItemContainerGenerator.ContainerFromItem(RuntimeHelpers.GetObjectValue(item)) as Page;
        }

        private void TransitionIn(Page page, IList oldItems, bool goForward, bool animate)
        {
            if (page is object)
            {
                PagePanel pagePanel = this.InternalItemsHost;
                if (pagePanel is object)
                {
                    // Going forward, an incoming page starts one panel width to the right; going
                    // back, one width to the left. Either way it ends at 0.
                    double startValue = goForward ? pagePanel.RenderSize.Width : -pagePanel.RenderSize.Width;
                    double endValue = 0d;
                    // On a first selection, or with animation off, there is nothing to animate
                    // against, so the page is placed at once.
                    if (!animate || oldItems is null || oldItems.Count == 0)
                    {
                        TransitionPage(page, startValue, endValue, true);
                    }
                    else
                    {
                        TransitionPageWithAnimation(page, startValue, endValue, true);
                    }
                }
            }
        }

        private void TransitionOut(Page page, IList newItems, bool goForward, bool animate)
        {
            if (page is object)
            {
                PagePanel pagePanel = this.InternalItemsHost;
                if (pagePanel is object)
                {
                    double startValue = 0d;
                    // An outgoing page leaves on the side opposite to where the incoming page
                    // enters.
                    double endValue = goForward ? -pagePanel.RenderSize.Width : pagePanel.RenderSize.Width;

                    if (animate)
                    {
                        TransitionPageWithAnimation(page, startValue, endValue, false);
                    }
                    else
                    {
                        TransitionPage(page, startValue, endValue, false);
                    }
                }
            }
        }

        private void TransitionPageWithAnimation(Page page, double startValue, double endValue, bool transitionIn)
        {
            // A Transition value other than these three matches no case, and the page is left
            // untouched.
            switch (Transition)
            {
                case PageTransition.None:
                    {
                        TransitionPage(page, startValue, endValue, transitionIn);
                        break;
                    }

                case PageTransition.Slide:
                    {
                        SlideTransition(page, startValue, endValue, transitionIn);
                        break;
                    }

                case PageTransition.Fade:
                    {
                        FadeTransition(page, startValue, endValue, transitionIn);
                        break;
                    }
            }
        }

        private async void SlideTransition(Page page, double startValue, double endValue, bool transitionIn)
        {
            // Animates X from startValue to endValue over 0.75 seconds; the key spline (0.5, 0.5,
            // 0, 1) makes the motion slow sharply near the end.
            var storyboard = new DoubleAnimationUsingKeyFrames();
            var splineBegin = new SplineDoubleKeyFrame(startValue, KeyTime.FromTimeSpan(TimeSpan.Zero));
            _ = storyboard.KeyFrames.Add(splineBegin);

            var keyTime = KeyTime.FromTimeSpan(TimeSpan.FromSeconds(0.75d));
            var splineEnd = new SplineDoubleKeyFrame(endValue, keyTime, new KeySpline(0.5d, 0.5d, 0d, 1d));
            _ = storyboard.KeyFrames.Add(splineEnd);

            // An incoming page is enabled and shown before it moves so it can be seen sliding in.
            if (transitionIn)
            {
                page.IsEnabled = true;
                page.Visibility = Visibility.Visible;
            }

            page.AnimationStarted();
            // SnapshotAndReplace starts from the current animated X, so a slide that interrupts
            // another continues from where the page is.
            await AnimationHelper.BeginAnimationAsync(page.RenderTransform, TranslateTransform.XProperty, storyboard, HandoffBehavior.SnapshotAndReplace);
            page.AnimationCompleted();

            if (!transitionIn)
            {
                page.IsEnabled = false;
                page.Visibility = Visibility.Hidden;
            }

            // Once the slide has finished, any page that is no longer selected has its local X set
            // to the panel width.
            if (InternalItemsHost is object)
            {
                if (!page.IsSelected)
                {
                    ((TranslateTransform)page.RenderTransform).X = InternalItemsHost.RenderSize.Width;
                }
            }
        }

        private async void FadeTransition(Page page, double startValue, double endValue, bool transitionIn)
        {
            var storyboard = new DoubleAnimationUsingKeyFrames();
            var splineBegin = new SplineDoubleKeyFrame(startValue, KeyTime.FromTimeSpan(TimeSpan.Zero));
            _ = storyboard.KeyFrames.Add(splineBegin);

            var keyTime = KeyTime.FromTimeSpan(TimeSpan.FromSeconds(0.75d));
            var splineEnd = new SplineDoubleKeyFrame(endValue, keyTime, new KeySpline(0.5d, 0.5d, 0d, 1d));
            _ = storyboard.KeyFrames.Add(splineEnd);
            // The same key frames are reused for opacity: their values become 0 to 1 for a page
            // coming in and 1 to 0 for one going out.
            splineBegin.Value = transitionIn ? 0d : 1d;
            splineEnd.Value = transitionIn ? 1d : 0d;

            if (transitionIn)
            {
                // An incoming page is snapped to its final X of 0, so only its opacity changes.
                page.RenderTransform.SetValue(TranslateTransform.XProperty, endValue);
                page.IsEnabled = true;
                page.Visibility = Visibility.Visible;
            }

            page.AnimationStarted();
            await AnimationHelper.BeginAnimationAsync(page, OpacityProperty, storyboard, HandoffBehavior.SnapshotAndReplace);
            page.AnimationCompleted();

            if (!transitionIn)
            {
                page.IsEnabled = false;
                page.Visibility = Visibility.Hidden;
                // Removing the opacity animation drops the held value of 0, so the hidden page
                // regains its base opacity the next time it is shown.
                page.BeginAnimation(OpacityProperty, null);
            }
        }

        /// <summary>
        /// Jumps straight to the end position, and enables and shows the page only when it comes
        /// in.
        /// </summary>
        private void TransitionPage(Page page, double startValue, double endValue, bool transitionIn)
        {
            page.RenderTransform.SetValue(TranslateTransform.XProperty, endValue);
            // An outgoing page is disabled but not hidden, so it stays visible at the end position
            // set above, one panel width to the side.
            page.IsEnabled = transitionIn;
            if (transitionIn)
            {
                page.Visibility = Visibility.Visible;
            }
        }

        #endregion
    }
}
