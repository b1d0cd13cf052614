/*
 * Animates a WPF content control between its previous and new content. After the template supplies
 * the old and new presenters, each Content change puts the old value in one presenter and the new
 * value in the other. If the control has loaded and DisplayTransition is true, the change tells a
 * navigation-aware Transition the direction, snapshots both presenters as brushes, swaps the child
 * grid for the transition grid and plays the Transition's storyboard there. When the storyboard
 * completes, FinishTransition cleans up, brings the new presenter to the front, restores the child
 * grid and raises TransitionCompleted.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media.Animation;
using System.Windows.Media;
using ixdeMex.Framework.WPF.Controls.Transitions;
using Microsoft.VisualBasic.CompilerServices;



namespace ixdeMex.Framework.WPF.Controls
{
    public class TransitionContentPresenter : ContentControl, Transitions.ITransitionProvider
    {
        private int _currentIndex;

        private Grid _childContainer;
        private FrameworkElement _nextChild;
        private FrameworkElement _prevChild;
        /// <summary>
        /// True from the start of a transition until FinishTransition; while true, ApplyTransition
        /// does nothing, so a Content change mid-animation only swaps the presenters' contents.
        /// </summary>
        private bool _isPlaying;
        private System.Windows.Threading.DispatcherTimer _restTimer;

        private ContentPresenter _oldContentPresenter;
        private ContentPresenter _newContentPresenter;
        /// <summary>
        /// Set once by the Loaded handler and never cleared, so Content assigned before first load
        /// shows without animation.
        /// </summary>
        private bool _Loaded;

        public static readonly DependencyProperty TransitionProperty =
            DependencyProperty.Register("Transition", typeof(Transition), typeof(TransitionContentPresenter), new PropertyMetadata(null));

        public Transition Transition
        {
            get
            {
                return (Transition)GetValue(TransitionProperty);
            }

            set
            {
                SetValue(TransitionProperty, value);
            }
        }

        private Duration m_RestDuration;

        public Duration RestDuration
        {
            get
            {
                return m_RestDuration;
            }

            set
            {
                m_RestDuration = value;
            }
        }


        public static readonly DependencyProperty GoForwardProperty =
            DependencyProperty.Register("GoForward", typeof(bool), typeof(TransitionContentPresenter), new FrameworkPropertyMetadata(false));

        public bool GoForward
        {
            get
            {
                return Conversions.ToBoolean(GetValue(GoForwardProperty));
            }

            set
            {
                SetValue(GoForwardProperty, value);
            }
        }

        public static readonly DependencyProperty DisplayTransitionProperty =
            DependencyProperty.Register("DisplayTransition", typeof(bool), typeof(TransitionContentPresenter), new FrameworkPropertyMetadata(true));

        public bool DisplayTransition
        {
            get
            {
                return Conversions.ToBoolean(GetValue(DisplayTransitionProperty));
            }

            set
            {
                SetValue(DisplayTransitionProperty, value);
            }
        }

        public event System.EventHandler TransitionCompleted;

        static TransitionContentPresenter()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(TransitionContentPresenter), new FrameworkPropertyMetadata(typeof(TransitionContentPresenter)));
            // Keeps a null default but adds the change callback that drives every transition.
            ContentProperty.OverrideMetadata(typeof(TransitionContentPresenter), new FrameworkPropertyMetadata(null, OnContentValueChanged));
        }
        public TransitionContentPresenter()
        {
            Loaded += (_, __) => _Loaded = true;
        }

        private static void OnContentValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((TransitionContentPresenter)d).OnContentValueChanged(e);
        }

        private void OnContentValueChanged(DependencyPropertyChangedEventArgs e)
        {
            // Both presenters are reused on every change; going from A to B puts A in the old
            // presenter and B in the new one.
            if (_oldContentPresenter != null && _newContentPresenter != null)
            {
                _oldContentPresenter.Content = e.OldValue;
                _newContentPresenter.Content = e.NewValue;
                if ((_Loaded && DisplayTransition))
                {
                    // The direction is set before ApplyTransition so that Setup and
                    // PrepareStoryboard already see it.
                    if (Transition is INavigationAware)
                    {
                        if (GoForward)
                        {
                            (Transition as INavigationAware).GoForward();
                        }
                        else
                        {
                            (Transition as INavigationAware).GoBackward();
                        }
                    }

                    ApplyTransition(_oldContentPresenter, _newContentPresenter);
                }
            }
        }

        /// <summary>
        /// Throws when a transition should start but Transition is null; both elements are made
        /// Visible because the previous restack hid the old one.
        /// </summary>
        protected void ApplyTransition(FrameworkElement prevChild, FrameworkElement nextChild)
        {

            if (!_isPlaying)
            {
                if (Transition == null)
                {
                    throw new Exception("No Transition has been set");
                }

                _prevChild = prevChild;
                _nextChild = nextChild;
                _prevChild.Visibility = Visibility.Visible;
                _nextChild.Visibility = Visibility.Visible;

                // Hidden still keeps layout, so the ActualWidth and ActualHeight that CreateBrush
                // reads stay valid after the child grid is hidden.
                SwitchToTransitionMode(true);

                // Owner is assigned before Setup and PrepareStoryboard, so those calls can already
                // reach this presenter, for example to add elements to the transition grid.
                Transition.Owner = this;
                Transition.Setup(CreateBrush(_prevChild), CreateBrush(_nextChild));

                Storyboard sb = Transition.PrepareStoryboard();
                PlayStoryboard(sb);
            }

        }

        public override void OnApplyTemplate()
        {
            // Parts are looked up by name; without PART_OldContent or PART_NewContent, Content
            // changes never animate.
            _childContainer = GetTemplateChild("PART_ChildrenContainer") as Grid;
            TransitionContainer = GetTemplateChild("PART_TransitionElementsContainer") as Grid;
            _oldContentPresenter = GetTemplateChild("PART_OldContent") as ContentPresenter;
            _newContentPresenter = GetTemplateChild("PART_NewContent") as ContentPresenter;
            base.OnApplyTemplate();
        }


        private void PlayStoryboard(Storyboard sb)
        {
            // The handler removes itself on the first Completed, so a storyboard that is prepared
            // again does not call FinishTransition once for each earlier run.
            EventHandler handler = null;
            handler = (sender, e) => {
                sb.Completed -= handler;
                FinishTransition();
            };
            sb.Completed += handler;
            // The transition grid is passed as the containing object for the storyboard's targets.
            sb.Begin((TransitionContainer as FrameworkElement));
        }

        private void SwitchToTransitionMode(bool isTransition)
        {
            if (isTransition)
            {
                TransitionContainer.Visibility = Visibility.Visible;
                _childContainer.Visibility = Visibility.Hidden;
            }
            else
            {
                TransitionContainer.Visibility = Visibility.Hidden;
                _childContainer.Visibility = Visibility.Visible;
            }

            _isPlaying = isTransition;
        }

        private static Brush CreateBrush(FrameworkElement elt)
        {
            var b = new VisualBrush(elt);
            // An absolute viewbox of the element's laid-out size, such as 0,0,300,200 for a 300 by
            // 200 element, maps exactly that area rather than the bounds of its drawn content.
            b.Viewbox = new Rect(0, 0, elt.ActualWidth, elt.ActualHeight);
            b.ViewboxUnits = BrushMappingMode.Absolute;
            return b;
        }

        private void ChangeChildrenStackOrder()
        {
            // The new child goes on top, and every other child goes below it and is hidden until
            // the next ApplyTransition shows it again.
            Panel.SetZIndex(_nextChild, 1);
            foreach (UIElement child in _childContainer.Children)
            {
                if (child != _nextChild)
                {
                    Panel.SetZIndex(child, 0);
                    child.Visibility = Visibility.Hidden;
                }
            }
        }

        /// <summary>
        /// Leaving transition mode clears _isPlaying before the event is raised, so handlers see
        /// the finished state and can start another transition.
        /// </summary>
        public void FinishTransition()
        {
            if (Transition != null)
            {
                Transition.Cleanup();
            }
            // Elements added through AddTransitionElement last for only one transition.
            TransitionContainer.Children.Clear();
            ChangeChildrenStackOrder();
            SwitchToTransitionMode(false);

            NotifyTransitionCompleted();
        }

        private void NotifyTransitionCompleted()
        {
            // Raised with null event arguments.
            TransitionCompleted?.Invoke(this, null);
        }

        private Grid m_TransitionContainer;
        internal Grid TransitionContainer { get => m_TransitionContainer; set => m_TransitionContainer = value; }
        /// <summary>
        /// Returns the base control's laid-out height unchanged.
        /// </summary>
        public double ActualHeight
        {
            get
            {
                return base.ActualHeight;
            }
        }

        /// <summary>
        /// Returns the base control's laid-out width unchanged.
        /// </summary>
        public double ActualWidth
        {
            get
            {
                return base.ActualWidth;
            }
        }

        /// <summary>
        /// Places an element in the transition grid, which is visible only while a transition
        /// plays.
        /// </summary>
        public void AddTransitionElement(FrameworkElement el)
        {
            TransitionContainer.Children.Add(el);
        }
    }
}
