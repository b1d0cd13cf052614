using System;
using System.ComponentModel;
using System.Linq.Expressions;
using ixdeMex.Framework.Core.Utilities;

namespace ixdeMex.Framework.WPF.Helpers
{
	/// <summary>
	/// Helper class for dealing with many <see cref="PropertyChangedEventManager"/>s in dynamic scenarios.
	/// </summary>
	public class PropertyChangedManager<T>
	{

		#region 'Fields

		/// <summary>
		/// Delegate method attached to the property update.
		/// </summary>
		private readonly Action<T> _OnUpdated;

		/// <summary>
		/// Delegate method attached to the any value update.
		/// </summary>
		private readonly Action<T, string> _OnAnyUpdated;

		/// <summary>
		/// The property name associated with this manager.
		/// </summary>
		private readonly string _PropertyName = String.Empty;

		#endregion

		#region 'Constructors

		/// <summary>
		/// Initialize a new instance.
		/// </summary>
		/// <param name="propertyExpression">The lambda expression which contains the name of the property.</param>
		/// <param name="onUpdated">Delegate method that executes when the property updates.</param>
		public PropertyChangedManager(Expression<Func<T, object>> propertyExpression, Action<T> onUpdated)
		{
			if (propertyExpression == null) {
				throw new ArgumentNullException("propertyExpression");
			}
			if (onUpdated == null) {
				throw new ArgumentNullException("onUpdated");
			}
			_PropertyName = PropertyHelper.ExtractPropertyName(propertyExpression, false);
			_OnUpdated = onUpdated;
		}

		#endregion

		#region 'Properties

		/// <summary>
		/// The name of the property this <see cref="PropertyChangedManager{T}"/> is managing.
		/// </summary>
		public string PropertyName
		{
			get { return _PropertyName; }
		}

		#endregion

		#region 'Methods

		/// <summary>
		/// Updates the manager to reference another <see cref="BindableBase"/>.
		/// </summary>
		/// <param name="oldValue">The old <see cref="BindableBase"/> being stopped referenced.</param>
		/// <param name="newValue">The new <see cref="BindableBase"/> being referenced.</param>
		public void Update(T oldValue, T newValue)
		{
			// If this is observable then remove the handler.
			if (oldValue is INotifyPropertyChanged) {
				// The old instance is unsubscribed first, then the callback runs for newValue even
				// when it is null or not observable, so onUpdated must accept null.
				PropertyChangedEventManager.RemoveHandler((INotifyPropertyChanged)oldValue, this.OnINotifyPropertyChanged, PropertyName);
			}

			// Update
			this.RaiseOnUpdated(newValue);

			// If this is observable then add handler
			if (newValue is INotifyPropertyChanged) {
				// PropertyChangedEventManager holds listeners weakly, so the owner must keep this
				// manager referenced or notifications stop.
				PropertyChangedEventManager.AddHandler((INotifyPropertyChanged)newValue, this.OnINotifyPropertyChanged, PropertyName);
			}
		}

		/// <summary>
		/// Fires when a property has changed.
		/// </summary>
		private void OnINotifyPropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			// sender is the instance registered in Update, which was a T.
			var value = (T)sender;
			// Only an exact name match triggers. A notification with an empty or null name, which
			// signals that all properties changed, is ignored.
			if (!string.IsNullOrEmpty(PropertyName) && e.PropertyName == PropertyName) {
				this.RaiseOnUpdated(value);
			}
		}

		/// <summary>
		/// Raises the event to perform the custom logic.
		/// </summary>
		/// <param name="target">The target <see cref="BindableBase"/> that has updated.</param>
		private void RaiseOnUpdated(T target)
		{
			_OnUpdated.Invoke(target);
		}
		#endregion

	}

}
