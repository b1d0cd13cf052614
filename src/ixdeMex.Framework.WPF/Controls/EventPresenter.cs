/*
 * Turns WPF keyboard and mouse input on a transparent, clipping Grid into calls on the
 * IEventHandler chosen from the Handler property, and detects clicks, double-clicks and drags on
 * top of the plain button events. Each press forwards the raw down event, counts the press, stores
 * its position and arguments, and starts a timer set to the system double-click time. While that
 * timer runs, releases are counted and moves are checked; a tick, or a move of more than two units
 * before any release, lets ProcessMouseEvents choose drag, click or double-click and clear the
 * counters.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Threading;

namespace ixdeMex.Framework.WPF.Controls
{
    public class EventPresenter : Grid
    {
        public EventPresenter()
        {
            _Timer = new DispatcherTimer();
            _SizeChangedTimer = new DispatcherTimer(DispatcherPriority.Background);
            Background = Brushes.Transparent;
            ClipToBounds = true;
            // GetDoubleClickTime gives the system double-click interval in milliseconds, so
            // presses and releases inside one interval are grouped into a single gesture.
            _Timer.Interval = TimeSpan.FromMilliseconds(GetDoubleClickTime());
            // A tick carries no mouse data of its own, so the arguments stored by the latest press
            // are replayed.
            _Timer.Tick += (sender, args) => ProcessMouseEvents(_MouseDownArgs);
        }

        public object Handler
        {
            get => GetValue(HandlerProperty);
            set => SetValue(HandlerProperty, value);
        }

        [DllImport("user32.dll", CharSet = CharSet.Auto, ExactSpelling = true)]
        public static extern int GetDoubleClickTime();

        /// <summary>
        /// Every change runs OnHandlerChanged, which rebuilds _TargetHandler; the input overrides
        /// read only that field, never this property.
        /// </summary>
        public static readonly DependencyProperty HandlerProperty = DependencyProperty.Register(nameof(Handler), typeof(object), typeof(EventPresenter), new FrameworkPropertyMetadata(null, (d, e) => ((EventPresenter)d).OnHandlerChanged(e.OldValue, e.NewValue)));
        private readonly DispatcherTimer _Timer;
        private readonly DispatcherTimer _SizeChangedTimer;
        private IEventHandler _TargetHandler;

        /// <summary>
        /// An IEventHandler is used as it is, an ItemsControl is wrapped through its Items, and any
        /// other IEnumerable is wrapped directly. Every other value, null included, clears the
        /// target, so events still get base handling but are forwarded nowhere.
        /// </summary>
        private void OnHandlerChanged(object oldValue, object newValue)
        {
            if (newValue is IEventHandler)
                _TargetHandler = (IEventHandler)newValue;
            else if (newValue is ItemsControl)
                _TargetHandler = new EnumerableEventHandler(((ItemsControl)newValue).Items);
            else if (newValue is IEnumerable)
                _TargetHandler = new EnumerableEventHandler((IEnumerable)newValue);
            else
                _TargetHandler = null;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            _TargetHandler?.HandleKeyDown(this, e);
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            _TargetHandler?.HandleKeyUp(this, e);
        }

        protected override void OnMouseEnter(MouseEventArgs e)
        {
            base.OnMouseEnter(e);
            _TargetHandler?.HandleMouseEnter(this, e);
        }

        protected override void OnMouseLeave(MouseEventArgs e)
        {
            base.OnMouseLeave(e);
            _TargetHandler?.HandleMouseLeave(this, e);
        }

        protected override void OnMouseDown(MouseButtonEventArgs e)
        {
            base.OnMouseDown(e);
            _TargetHandler?.HandleMouseButtonDown(this, e);
            _MouseDownCount++;
            _MouseDownPosition = e.GetPosition(this);
            _MouseDownArgs = e;
            _Timer.Start();
        }

        /// <summary>
        /// The two counters describe the gesture in progress, while the stored arguments and
        /// position belong to its latest press.
        /// </summary>
        private MouseButtonEventArgs _MouseDownArgs;
        private int _MouseDownCount;

        private Point _MouseDownPosition;

        private int _MouseUpCount;

        /// <summary>
        /// A release inside the gesture window is only counted and left to ProcessMouseEvents.
        /// Outside it, as after a drag, the counters are cleared, the release is forwarded and
        /// capture is dropped.
        /// </summary>
        protected override void OnMouseUp(MouseButtonEventArgs e)
        {
            base.OnMouseUp(e);
            if (_Timer.IsEnabled)
            {
                _MouseUpCount++;
            }
            else
            {
                _MouseUpCount = 0;
                _MouseDownCount = 0;
                _TargetHandler?.HandleMouseButtonUp(this, e);
                ReleaseMouseCapture();
            }
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            // Only before the first release can movement turn a press into a drag; once a release
            // is counted, movement no longer affects the gesture.
            if (_Timer.IsEnabled && _MouseUpCount == 0)
                ProcessMouseEvents(_MouseDownArgs);
            // Capture taken by OnMouseDrag is dropped here as soon as no button is held.
            if (IsMouseCaptured && e.LeftButton != MouseButtonState.Pressed && e.RightButton != MouseButtonState.Pressed && e.MiddleButton != MouseButtonState.Pressed)
                ReleaseMouseCapture();
            _TargetHandler?.HandleMouseMove(this, e);
        }

        protected override void OnMouseWheel(MouseWheelEventArgs e)
        {
            base.OnMouseWheel(e);
            _TargetHandler?.HandleMouseWheel(this, e);
        }

        /// <summary>
        /// Capturing after the drag call keeps later move and release events coming to this element
        /// when the pointer leaves it.
        /// </summary>
        private void OnMouseDrag(MouseButtonEventArgs e)
        {
            _TargetHandler?.HandleMouseDrag(this, e);
            CaptureMouse();
        }

        private void ProcessMouseEvents(MouseButtonEventArgs e)
        {
            if (_Timer.IsEnabled)
            {
                Point pos = e.GetPosition(this);
                _Timer.Stop();
                // Counts map to gestures: 1 press and 0 releases is a pending press or drag, 1 and
                // 1 is a click, and 2 or more of each is a double-click. Any other mix, such as 2
                // presses and 1 release, is dropped with no call.
                if (_MouseDownCount == 1 && _MouseUpCount == 0)
                {
                    // The larger axis offset from the press point decides. A press at (10,10) with
                    // the pointer at (12,11) is within 2 and keeps waiting; at (13,10) it is a
                    // drag.
                    if (Math.Max(Math.Abs(_MouseDownPosition.X - pos.X), Math.Abs(_MouseDownPosition.Y - pos.Y)) <= 2d)
                    {
                        // A press held still never becomes a click by itself; each tick re-checks
                        // it until it moves or is released.
                        _Timer.Start();
                        return;
                    }
                    OnMouseDrag(e);
                }
                else if (_MouseDownCount == 1 && _MouseUpCount == 1)
                    _TargetHandler?.HandleMouseClick(this, e);
                else if (_MouseDownCount > 1 && _MouseUpCount > 1)
                    _TargetHandler?.HandleMouseDoubleClick(this, e);
                // The counters are cleared in every decided case, so the next press starts a new
                // gesture.
                _MouseUpCount = 0;
                _MouseDownCount = 0;
            }
        }
    }
}
