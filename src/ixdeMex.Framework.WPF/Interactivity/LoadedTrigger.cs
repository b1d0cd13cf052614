using System.Diagnostics.CodeAnalysis;
using System.Reactive.Disposables;
using System.Windows;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Base class that triggers when its <see cref="FrameworkElement" /> is loaded.
    /// </summary>
    /// <remarks>
    /// Inheriting classes should override <see cref="OnLoaded" /> 
    /// when its <see cref="TriggerBase{T}.AssociatedObject" /> is loaded.  It may also override <see cref="OnUnloaded"/>
    /// if is necessary to perform additional cleanup.
    /// </remarks>
    public class LoadedTrigger<T> : TriggerBase<T> where T : FrameworkElement
    {
        /// <summary>
        /// Flag to determine if already unloaded or not.
        /// </summary>
        private bool _IsCleanedUp;

        /// <summary>
        /// Disposables that should occur on unloaded.
        /// </summary>
        protected readonly CompositeDisposable UnloadedDisposables;

        /// <summary>
        /// Initializes a new instance of the <see cref="LoadedTrigger{T}" /> class.
        /// </summary>
        public LoadedTrigger()
            : base()
        {
            UnloadedDisposables = new CompositeDisposable();
        }

        /// <summary>
        /// Called after the trigger is attached to an AssociatedObject.
        /// </summary>
        protected sealed override void OnAttached()
        {
            // The flag is reset so that a trigger detached and then attached again can clean up
            // once more.
            _IsCleanedUp = false;

            // An element that is already loaded raises no Loaded event for this attach, so
            // OnLoaded is called directly.
            if (AssociatedObject.IsLoaded)
                OnLoaded();

            AssociatedObject.Loaded += new RoutedEventHandler(AssociatedObjectLoaded);
            AssociatedObject.Unloaded += new RoutedEventHandler(AssociatedObjectUnloaded);
        }

        /// <summary>
        /// Called when the trigger is being detached from its AssociatedObject, but before it has actually occurred.
        /// </summary>
        protected sealed override void OnDetaching()
        {
            // The Unloaded handler is removed inside CleanUp instead, which also covers unloading
            // without a detach.
            AssociatedObject.Loaded -= new RoutedEventHandler(AssociatedObjectLoaded);
            CleanUp();
        }

        /// <summary>
        /// Invoked when the <see cref="AssociatedObject" /> is loaded.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RoutedEventArgs" /> instance containing the event data.</param>
        private void AssociatedObjectLoaded(object sender, RoutedEventArgs e)
        {
            if (_IsCleanedUp)
            {
                _IsCleanedUp = false;
                AssociatedObject.Unloaded += new RoutedEventHandler(AssociatedObjectUnloaded);
            }

            OnLoaded();
        }

        /// <summary>
        /// Invoked when the <see cref="AssociatedObject" /> is unloaded.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="RoutedEventArgs" /> instance containing the event data.</param>
        private void AssociatedObjectUnloaded(object sender, RoutedEventArgs e)
        {
            CleanUp();
        }

        /// <summary>
        /// Performs the cleanup events when detaching or unloading.
        /// </summary>
        private void CleanUp()
        {
            // Guards against running the cleanup twice when Unloaded and detach both happen.
            if (!_IsCleanedUp)
            {
                AssociatedObject.Unloaded -= new RoutedEventHandler(AssociatedObjectUnloaded);

                _IsCleanedUp = true;

                // Clear disposes the current entries but leaves the composite usable, so a later
                // load can register new disposables.
                UnloadedDisposables.Clear();

                OnUnloaded();
            }
        }

        /// <summary>
        /// Called when [loaded].
        /// </summary>
        protected virtual void OnLoaded()
        {
        }

        /// <summary>
        /// Called when [unloaded].
        /// </summary>
        protected virtual void OnUnloaded()
        {
        }
    }
}
