using System.Diagnostics.CodeAnalysis;
using System.Windows;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Represents a monitored state of an object of type T.  When the state changes to true, the <see cref="StateTrigger{T}.IsActive"/> will be set to true.
    /// </summary>

    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public class StateTrigger<T> : LoadedTrigger<T> where T : FrameworkElement
    {
        /// <summary>
        /// Read-only dependency property key for the <see cref="StateTrigger{T}.IsActive"/>.
        /// </summary>
        private static DependencyPropertyKey _IsActivePropertyKey =
            DependencyProperty.RegisterReadOnly("IsActive", typeof(bool), typeof(StateTrigger<T>), new FrameworkPropertyMetadata(false, (d, e) => ((StateTrigger<T>)d).OnIsActiveChanged((bool)e.NewValue)));

        /// <summary>
        /// Read-only dependency property for the <see cref="StateTrigger{T}.IsActive"/>.
        /// </summary>
        private static DependencyProperty _IsActiveProperty = IsActivePropertyKey.DependencyProperty;

        /// <summary>
        /// Initializes a new instance of the <see cref="StateTrigger{T}" /> class.
        /// </summary>
        public StateTrigger() : base()
        {
        }

        /// <summary>
        /// Gets the is active property key.
        /// </summary>
        /// <value>
        /// The is active property key.
        /// </value>
        private static DependencyPropertyKey IsActivePropertyKey
        {
            // Only the key can set the read-only IsActive value, so it stays private and derived
            // classes go through the protected setter.
            get { return _IsActivePropertyKey; }
        }

        /// <summary>
        /// Gets the is active property.
        /// </summary>
        /// <value>
        /// The is active property.
        /// </value>
        private static DependencyProperty IsActiveProperty
        {
            get { return _IsActiveProperty; }
        }

        /// <summary>
        /// Gets whether the monitored state is true or not.
        /// </summary>
        /// <value>The is active.</value>
        public bool IsActive
        {
            get { return (bool)GetValue(IsActiveProperty); }
            protected set { SetValue(IsActivePropertyKey, value); }
        }

        /// <summary>
        /// Raises actions when IsActive is changed to true.
        /// </summary>
        /// <param name="isActive">if set to <c>true</c> [is active].</param>
        private void OnIsActiveChanged(bool isActive)
        {
            // Actions run only on a change to true. Setting true again does nothing, because the
            // value did not change, and a change to false runs no actions.
            if (isActive)
            {
                InvokeActions(null);
            }
        }
    }
}
