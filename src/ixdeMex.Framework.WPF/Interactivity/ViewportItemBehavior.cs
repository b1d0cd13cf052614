using System.Reflection;
using System.Windows;
using System.Windows.Data;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Attaches a boolean DependencyProperty from the ViewportBehavior which will return whether the SourceObject is currently in the viewport.
    /// The TargetObject will then recieve that value through that TargetProperty
    /// </summary>
    public class ViewportItemBehavior : System.Windows.Interactivity.Behavior<FrameworkElement>
    {
        #region "Dependency Properties"

        /// <summary>
        /// This will monitor the source object for it's IsInViewport state. 
        /// This can be the AssociatedObject, or a cooresponding object like a ViewModel.
        /// Note this requirement for a source object is just in case an object is removed from 
        /// the UI, like in an ItemsControl, and we may need to inform the TargetObject that it has left the viewport.
        /// </summary>
        public static readonly DependencyProperty SourceObjectProperty = DependencyProperty.Register("SourceObject", typeof(object), typeof(ViewportItemBehavior), new FrameworkPropertyMetadata(null, OnSourceObjectChanged));

        /// <summary>
        /// This can be either the AssociatedObject, or a cooresponding object (like a ViewModel)
        /// </summary>
        public static readonly DependencyProperty TargetObjectProperty = DependencyProperty.Register("TargetObject", typeof(object), typeof(ViewportItemBehavior), new FrameworkPropertyMetadata(null, OnTargetObjectChanged));

        /// <summary>
        /// Names a public writable property on TargetObject; it is looked up by reflection, so a
        /// misspelled or read-only name leaves the behavior silently inert.
        /// </summary>
        public static readonly DependencyProperty TargetPropertyNameProperty = DependencyProperty.Register("TargetPropertyName", typeof(string), typeof(ViewportItemBehavior), new FrameworkPropertyMetadata(null, OnTargetPropertyNameChanged));

        /// <summary>
        /// Private bridge property. It is bound to ViewportBehavior.IsInViewport on the
        /// SourceObject so that its change callback can push the value into the target.
        /// </summary>
        private static readonly DependencyProperty IsInViewportInternalProperty = DependencyProperty.Register("IsInViewportInternal", typeof(bool), typeof(ViewportItemBehavior), new FrameworkPropertyMetadata(false, OnIsInViewportInternalChanged));

        #endregion
        /// <summary>
        /// Cached result of the reflection lookup. It is null whenever the target or the name is
        /// unset, or the property is missing or read-only.
        /// </summary>
        private PropertyInfo _TargetProperty;

        public ViewportItemBehavior()
        {
        }

        public object SourceObject
        {
            get { return GetValue(SourceObjectProperty); }
            set { SetValue(SourceObjectProperty, value); }
        }

        public object TargetObject
        {
            get { return GetValue(TargetObjectProperty); }
            set { SetValue(TargetObjectProperty, value); }
        }

        public string TargetPropertyName
        {
            get { return (string)GetValue(TargetPropertyNameProperty); }
            set { SetValue(TargetPropertyNameProperty, value); }
        }

        private bool IsInViewportInternal
        {
            get { return (bool)GetValue(IsInViewportInternalProperty); }
            set { SetValue(IsInViewportInternalProperty, value); }
        }

        protected override void OnAttached()
        {
        }

        /// <summary>
        /// Dropping the binding on detach stops a removed item from keeping the source alive and
        /// from writing into the target afterwards.
        /// </summary>
        protected override void OnDetaching()
        {
            ClearInternalBinding();
        }

        private static void OnSourceObjectChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ViewportItemBehavior)d).UpdateInternalBinding();
        }

        private static void OnTargetObjectChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ViewportItemBehavior)d).UpdateTargetProperty();
            ((ViewportItemBehavior)d).UpdateInternalBinding();
        }

        private static void OnTargetPropertyNameChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ViewportItemBehavior)d).UpdateTargetProperty();
        }

        private static void OnIsInViewportInternalChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ViewportItemBehavior)d).UpdateBinding();
        }

        /// <summary>
        /// The binding is rebuilt when SourceObject or TargetObject changes, and it is cleared
        /// while no TargetObject is set.
        /// </summary>
        private void UpdateInternalBinding()
        {
            if (TargetObject == null)
            {
                ClearInternalBinding();
                return;
            }

            var myBinding = new Binding();
            // Set the Source of the binding according to the SourceObject property. If this is nothing, then this binding will not report any
            // change in it's underlying value.
            myBinding.Source = SourceObject;
            myBinding.Path = new PropertyPath(ViewportBehavior.IsInViewportProperty);
            myBinding.Mode = BindingMode.OneWay;
            // SetBinding replaces any earlier binding on the bridge property, so repeated source
            // changes never stack up bindings.
            BindingOperations.SetBinding(this, IsInViewportInternalProperty, myBinding);
        }

        private void ClearInternalBinding()
        {
            BindingOperations.ClearBinding(this, IsInViewportInternalProperty);
        }

        private void UpdateBinding()
        {
            // Both checks are needed because the bridge may change before the target or the
            // property name has been resolved.
            if (TargetObject != null && _TargetProperty != null)
            {
                _TargetProperty.SetValue(TargetObject, IsInViewportInternal);
            }
        }

        private void UpdateTargetProperty()
        {
            // Reset first, so a failed lookup leaves no stale property from the previous target
            // type.
            _TargetProperty = null;
            if (TargetObject != null && !string.IsNullOrEmpty(TargetPropertyName))
            {
                var newTargetProperty = TargetObject.GetType().GetProperty(TargetPropertyName);
                if (newTargetProperty != null && newTargetProperty.CanWrite)
                {
                    _TargetProperty = newTargetProperty;
                    // Push the current value at once, because the bridge callback only fires on a
                    // change and would otherwise leave the new target out of date.
                    UpdateBinding();
                }
            }
        }
    }
}
