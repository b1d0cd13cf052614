/*
 * Fans input events out to a list of IInputEventHandler objects, calling them in list order. Mouse
 * events come from the target control, and key events come from the Window that hosts the target.
 * Subscriptions are made each time the target is loaded and torn down each time it is unloaded, so
 * handlers get nothing while the control is out of the tree. Click versus double-click is derived
 * from the gap between successive mouse-ups. Dispose stops both the load tracking and the live
 * subscriptions.
 */
using System;
using System.Collections.Generic;
using System.Reactive;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;


namespace ixdeMex.Framework.WPF.Controls
{
    public class InputEventManager : List<IInputEventHandler>, IDisposable
    {
        /// <summary>
        /// The window whose key events are currently hooked. It can be null when the target has no
        /// hosting Window.
        /// </summary>
        private System.Windows.Window _Window;
        /// <summary>
        /// Non-null exactly while subscribed. Subscribe and Unsubscribe use it as their flag.
        /// </summary>
        private CompositeDisposable _Subscriptions;
        /// <summary>
        /// Holds the Loaded and Unloaded subscriptions. These live until Dispose, unlike
        /// _Subscriptions.
        /// </summary>
        private readonly CompositeDisposable _LoadSubscriptions = new CompositeDisposable();

        private readonly TimeSpan _DoubleClickTime;

        private readonly Control _Target;

        public InputEventManager(Control target)
        {
            // SystemInformation.DoubleClickTime is in milliseconds and is read once, so later
            // changes to the system setting are not picked up.
            _DoubleClickTime = TimeSpan.FromMilliseconds(System.Windows.Forms.SystemInformation.DoubleClickTime);

            if (target is null)
            {
                throw new ArgumentNullException(nameof(target));
            }

            _Target = target;
            // Loaded can fire more than once. The null check in Subscribe keeps repeated loads
            // from attaching handlers twice.
            _Target.WhenLoaded().Subscribe(x => Subscribe()).DisposeWith(_LoadSubscriptions);
            _Target.WhenUnloaded().Subscribe(x => Unsubscribe()).DisposeWith(_LoadSubscriptions);
        }

        /// <summary>
        /// The window is looked up again on every load, so moving the control to another Window
        /// rebinds the key handlers to the new one.
        /// </summary>
        private void Subscribe()
        {
            if (_Subscriptions is null)
            {
                _Subscriptions = new CompositeDisposable();

                // Window
                AttachWindowEvents();

                // Local Events
                _Target.WhenMouseEnter().Subscribe(x => ForEach(y => y.HandleMouseEnter(x.Sender, x.EventArgs))).DisposeWith(_Subscriptions);
                _Target.WhenMouseLeave().Subscribe(x => ForEach(y => y.HandleMouseLeave(x.Sender, x.EventArgs))).DisposeWith(_Subscriptions);
                _Target.WhenMouseDown().Subscribe(x => ForEach(y => y.HandleMouseDown(x.Sender, x.EventArgs))).DisposeWith(_Subscriptions);
                _Target.WhenMouseUp().Subscribe(x => ForEach(y => y.HandleMouseUp(x.Sender, x.EventArgs))).DisposeWith(_Subscriptions);
                _Target.WhenMouseMove().Subscribe(x => ForEach(y => y.HandleMouseMove(x.Sender, x.EventArgs))).DisposeWith(_Subscriptions);
                _Target.WhenMouseWheel().Subscribe(x => ForEach(y => y.HandleMouseWheel(x.Sender, x.EventArgs))).DisposeWith(_Subscriptions);
                // TimeInterval measures from the previous mouse-up, or from subscription for the
                // first one. With a 500 ms double-click time, ups 300 ms apart send the second one
                // to HandleMouseDoubleClick, while ups 600 ms or more apart give HandleMouseClick.
                // A third quick up counts as another double-click.
                _Target.WhenMouseUp().TimeInterval().Subscribe(x =>
                {
                    if (x.Interval >= _DoubleClickTime)
                    {
                        ForEach(y => y.HandleMouseClick(x.Value.Sender, x.Value.EventArgs));
                    }
                    else
                    {
                        ForEach(y => y.HandleMouseDoubleClick(x.Value.Sender, x.Value.EventArgs));
                    }
                }).DisposeWith(_Subscriptions);
            }
        }

        private void Unsubscribe()
        {
            // Unsubscribe is a no-op when not subscribed, so both Unloaded and Dispose can call
            // it.
            if (!(_Subscriptions is null))
            {
                DetachWindowEvents();

                _Subscriptions.Dispose();
                _Subscriptions = null;
            }
        }

        private void AttachWindowEvents()
        {
            // Window.GetWindow returns null when the target is not inside a Window. No key events
            // are hooked then.
            var window = Window.GetWindow(_Target);

            // Unhooks the previous window only when the hosting window has changed.
            if (!ReferenceEquals(_Window, window))
            {
                DetachWindowEvents();
            }

            _Window = window;

            if (!(_Window is null))
            {
                _Window.KeyDown += OnKeyDown;
                _Window.KeyUp += OnKeyUp;
            }
        }

        private void DetachWindowEvents()
        {
            if (!(_Window is null))
            {
                _Window.KeyDown -= OnKeyDown;
                _Window.KeyUp -= OnKeyUp;
            }
        }

        #region Window Events

        /// <summary>
        /// Iterates the list directly, so a handler that adds or removes handlers during dispatch
        /// makes foreach throw InvalidOperationException.
        /// </summary>
        protected virtual void OnKeyDown(object sender, KeyEventArgs e)
        {
            foreach (var each in this)
            {
                each.HandleKeyDown(sender, e);
            }
        }

        protected virtual void OnKeyUp(object sender, KeyEventArgs e)
        {
            foreach (var each in this)
            {
                each.HandleKeyUp(sender, e);
            }
        }

        #endregion // Window Events

        #region IDisposable Support

        // To detect redundant calls
        private bool disposedValue = false;

        // IDisposable
        protected virtual void Dispose(bool disposing)
        {
            // A call with disposing false only sets the flag and releases nothing.
            if (!disposedValue)
            {
                if (disposing)
                {
                    // Load subscriptions go first, so a later Loaded cannot resubscribe after
                    // Unsubscribe runs.
                    _LoadSubscriptions.Dispose();
                    Unsubscribe();
                }
            }

            disposedValue = true;
        }

        public void Dispose()
        {
            Dispose(true);
        }
        #endregion
    }
}
