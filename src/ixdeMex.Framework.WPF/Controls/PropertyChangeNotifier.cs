using System;
using System.Windows;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Utility class that allows monitoring of a property change value on any
    /// DependencyObject. Change notification is passed to a callback that you
    /// can set or optionally you can capture the Value property in a binding
    /// and use binding notification to monitor the value for changes.
    /// 
    /// This is useful as you can easily monitor the binding of one object and
    /// 'intercept' notification to update another object, providing a binding
    /// pass through.
    /// 
    /// Use the Value to bind against or assign a callback method to call on changes.
    /// </summary>
    sealed class PropertyChangeNotifier : System.Windows.DependencyObject, IDisposable
    {

        /// <summary>
        /// Handlers receive the watched source object as sender, not this notifier, and it may be
        /// null once the source has been collected.
        /// </summary>
        public delegate void ValueChangedEventHandler(object sender, ValueChangedEventArgs e);
       

        private ValueChangedEventHandler ValueChangedEvent;

        /// <summary>
        /// The add and remove accessors retry with CompareExchange until no other thread has
        /// changed the handler list in between, so concurrent subscriptions are not lost.
        /// </summary>
        public event ValueChangedEventHandler ValueChanged
        {
            add
            {
                ValueChangedEventHandler handler1 = this.ValueChangedEvent;
                ValueChangedEventHandler handler2;
                do
                {
                    handler2 = handler1;
                    ValueChangedEventHandler handler3 = (ValueChangedEventHandler)Delegate.Combine(handler2, value);
                    handler1 = System.Threading.Interlocked.CompareExchange(ref this.ValueChangedEvent, handler3, handler2);
                }
                while ((object)handler1 != (object)handler2);
            }
            remove
            {
                ValueChangedEventHandler handler1 = this.ValueChangedEvent;
                ValueChangedEventHandler handler2;
                do
                {
                    handler2 = handler1;
                    ValueChangedEventHandler handler3 = (ValueChangedEventHandler)Delegate.Remove(handler2, value);
                    handler1 = System.Threading.Interlocked.CompareExchange(ref this.ValueChangedEvent, handler3, handler2);
                }
                while ((object)handler1 != (object)handler2);
            }
        }

        /// <summary>
        /// Initializes a new instance of the PropertyChangedNotifier class.
        /// </summary>
        public PropertyChangeNotifier(DependencyObject propertySource, string path)
            : this(propertySource, new PropertyPath(path))
        {
        }

        public PropertyChangeNotifier(DependencyObject propertySource, DependencyProperty property)
            : this(propertySource, new PropertyPath(property))
        {
        }

        /// <summary>
        /// Both arguments are required. The source is held only weakly, so the notifier does not
        /// keep it alive; the binding itself still refers to the source until Dispose clears it.
        /// </summary>
        public PropertyChangeNotifier(DependencyObject propertySource, PropertyPath property)
        {
            if ((propertySource == null))
                throw new ArgumentNullException("propertySource");
            if ((property == null))
                throw new ArgumentNullException("property");
            _propertySource = new System.WeakReference(propertySource);
            Binding binding = new Binding();
            binding.Path = property;
            binding.Mode = BindingMode.OneWay;
            binding.Source = propertySource;
            // The one-way binding pushes every change of the watched property into Value, whose
            // change callback then raises ValueChanged.
            BindingOperations.SetBinding(this, ValueProperty, binding);
        }

        private WeakReference _propertySource;
        /// <summary>
        /// Returns null once the source has been collected, and also if reading the weak reference
        /// throws.
        /// </summary>
        public DependencyObject PropertySource
        {
            get
            {
                DependencyObject returnValue = null;
                try
                {
                    if (_propertySource.IsAlive)
                        returnValue = _propertySource.Target as DependencyObject;
                    else
                        returnValue = null;
                }
                catch
                {
                    returnValue = null;
                }
                return returnValue;
            }
        }


        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(object), typeof(PropertyChangeNotifier), new FrameworkPropertyMetadata((object)null, (DependencyObject d, DependencyPropertyChangedEventArgs e) => ((PropertyChangeNotifier)d).OnValueChanged(e.OldValue, e.NewValue)));

        /// <summary>
        /// This Value property is the value of the property you are monitoring.
        /// You can bind against Value to check for changes. For performance reasons this
        /// is the destination for a binding 
        /// </summary>
        public object Value
        {
            get
            {
                return this.GetValue(ValueProperty);
            }
            set
            {
                this.SetValue(ValueProperty, value);
            }
        }

        private void OnValueChanged(object oldValue, object newValue)
        {
            // Copies the delegate first so a handler removed on another thread between the check
            // and the call cannot cause a null invocation.
            ValueChangedEventHandler handler = ValueChangedEvent;
            if (handler != null)
                handler(this.PropertySource, new ValueChangedEventArgs(oldValue, newValue));
        }

        /// <summary>
        /// Clearing the binding stops notifications and releases the binding's hold on the source;
        /// the notifier can't be rebound afterwards except by setting a new binding on
        /// ValueProperty.
        /// </summary>
        public void Dispose()
        {
            BindingOperations.ClearBinding(this, ValueProperty);
        }

    }

    /// <summary>
    /// Carries the previous and new value of the watched property; both can be null.
    /// </summary>
    public class ValueChangedEventArgs : EventArgs
    {

        private object _OldValue;
        private object _NewValue;

        public object OldValue
        {
            get
            {
                return _OldValue;
            }
        }


        public object NewValue
        {
            get
            {
                return _NewValue;
            }
        }


        public ValueChangedEventArgs(object oldValue, object newValue)
        {
            _OldValue = oldValue;
            _NewValue = newValue;
        }
    }

}
