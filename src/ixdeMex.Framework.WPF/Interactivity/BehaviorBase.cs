/*
 * Gives behaviors a load and unload lifecycle on top of attach and detach. Attaching runs OnLoaded
 * at once if the element is already loaded, then listens for Loaded and Unloaded. The _IsCleanedUp
 * flag makes unload work run once per load, whether it comes from the Unloaded event or from
 * detaching. Everything in UnloadedDisposables is disposed before OnUnloaded runs.
 */
using System.Reactive.Disposables;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Runs OnLoaded every time the element loads and OnUnloaded once per load, when it unloads
    /// or detaches.
    /// </summary>
    public class BehaviorBase<T> : Behavior<T>
        where T : FrameworkElement
    {
        #region Fields

        /// <summary>
        /// True after CleanUp has run for the current load; it is reset when the element loads
        /// again.
        /// </summary>
        private bool _IsCleanedUp;

        /// <summary>
        /// Subclasses add per-load subscriptions here. CleanUp disposes them and empties the
        /// collection, which stays usable for the next load.
        /// </summary>
        protected readonly CompositeDisposable UnloadedDisposables;

        #endregion

        #region  Constructors

        public BehaviorBase()
        {
            UnloadedDisposables = new CompositeDisposable();
        }

        #endregion

        #region Methods

        protected sealed override void OnAttached()
        {
            _IsCleanedUp = false;

            // Loaded will not fire for an element that is already loaded, so OnLoaded runs here
            // instead.
            if (AssociatedObject.IsLoaded)
            {
                OnLoaded();
            }

            AssociatedObject.Loaded += AssociatedObjectLoaded;
            AssociatedObject.Unloaded += AssociatedObjectUnloaded;
        }

        protected sealed override void OnDetaching()
        {
            AssociatedObject.Loaded -= AssociatedObjectLoaded;
            // If the element never loaded, OnUnloaded still runs here without a matching OnLoaded,
            // so overrides must allow for that.
            CleanUp();
        }

        private void AssociatedObjectLoaded(object sender, RoutedEventArgs e)
        {
            if (_IsCleanedUp)
            {
                _IsCleanedUp = false;
                AssociatedObject.Unloaded += AssociatedObjectUnloaded;
            }

            OnLoaded();
        }

        private void AssociatedObjectUnloaded(object sender, RoutedEventArgs e)
        {
            CleanUp();
        }

        private void CleanUp()
        {
            if (!_IsCleanedUp)
            {
                // Loaded stays subscribed after an unload, and a later reload subscribes Unloaded
                // again so that OnUnloaded runs for that load too.
                AssociatedObject.Unloaded -= AssociatedObjectUnloaded;
                _IsCleanedUp = true;
                UnloadedDisposables.Clear();
                OnUnloaded();
            }
        }

        protected virtual void OnLoaded()
        {
        }

        protected virtual void OnUnloaded()
        {
        }

        #endregion
    }
}
