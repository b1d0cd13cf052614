/*
 * Reads and writes values through WPF bindings without a visual tree, and makes copies of Binding,
 * MultiBinding and PriorityBinding objects. GetValue and SetValue attach the given binding to
 * Content on one static ContentControl, _Evaluator, after setting its DataContext. GetValue then
 * reads Content, and SetValue writes to it. Because every call rebinds that same shared control,
 * each call replaces the binding and data context of the call before it. As a WPF
 * DispatcherObject, the control is tied to the thread that first touches this class. CloneBinding
 * builds a new binding and copies the settings across, handling nested bindings by recursion.
 */
using System;
using System.Linq;
using System.Windows.Data;
using Microsoft.VisualBasic.CompilerServices;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Helpers
{
    /// <summary>
    /// Provides utility methods for WPF Binding
    /// </summary>
    [StandardModule]
    public static class BindingExtension
    {
        /// <summary>
        /// The Evaluator object for converting a dependency properties and setting values
        /// </summary>
        static ContentControl _Evaluator = new ContentControl();

        /// <summary>
        /// Gets a value from the BindingBase on a dataContext
        /// </summary>
        /// <param name="target"></param>
        /// <param name="dataContext"></param>
        /// <returns></returns>
        public static object GetValue(BindingBase target, System.Windows.DataObject dataContext)
        {
            // The data context is set before binding so that a binding with no explicit source
            // resolves its Path against dataContext. SetBinding replaces whatever binding an
            // earlier call left on Content.
            _Evaluator.DataContext = dataContext;
            BindingOperations.SetBinding(_Evaluator, ContentControl.ContentProperty, target);
            // WPF applies StringFormat only when the target property is a string, and Content is
            // typed object, so the format is applied here by hand.
            if(!string.IsNullOrEmpty(target.StringFormat))
            {
                var format = target.StringFormat;
                // A bare format is wrapped into a composite one: "N2" becomes "{0:N2}", and
                // 3.14159 is then returned as "3.14". A format that already has braces, such as
                // "{0} kg", is used as written.
                if (format.IndexOf('{') < 0)
                {
                    format = "{0:" + format + "}";
                }
                return string.Format(format, _Evaluator.Content);
            }
            return _Evaluator.Content;
        }

        /// <summary>
        /// Gets a value from the BindingBase and casts it as the type provided
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="target"></param>
        /// <param name="dataContext"></param>
        /// <returns></returns>
        public static T GetValue<T>(BindingBase target, System.Windows.DataObject dataContext)
        {
            // The result is unboxed or cast directly. When the binding has a StringFormat, the
            // result is a string, so T must then be string. A null result with a value-type T
            // throws.
            return (T)GetValue(target, dataContext);
        }

        /// <summary>
        /// Sets a value into a BindingBase
        /// </summary>
        /// <param name="target"></param>
        /// <param name="dataContext"></param>
        /// <param name="value"></param>
        public static void SetValue(BindingBase target, System.Windows.DataObject dataContext, object value)
        {
            // Only a plain Binding has its Mode forced to TwoWay, and this changes the caller's
            // object. MultiBinding and PriorityBinding keep their own mode.
            var targetBinding = target as Binding;
            if (targetBinding != null)
            {
                if (targetBinding.Mode != BindingMode.TwoWay)
                {
                    targetBinding.Mode = BindingMode.TwoWay;
                }
            }
            _Evaluator.DataContext = dataContext;
            BindingOperations.SetBinding(_Evaluator, ContentControl.ContentProperty, target);
            // Writing Content through a TwoWay binding pushes value back to the source. This
            // relies on Content's default PropertyChanged update trigger, so a binding set to
            // Explicit would not update its source here.
            _Evaluator.Content = value;
        }

        /// <summary>
        /// Creates a copy of a BindingBase object
        /// </summary>
        /// <param name="bindingBase"></param>
        /// <returns></returns>
        public static BindingBase CloneBinding(this BindingBase bindingBase)
        {
            // The copy is shallow for referenced settings: Converter, ConverterParameter,
            // FallbackValue, Source and similar objects are shared with the original, not
            // duplicated.
            if (bindingBase is Binding)
            {
                var source = (Binding)bindingBase;
                var target = new Binding();
                target.AsyncState = source.AsyncState;
                target.BindingGroupName = source.BindingGroupName;
                target.BindsDirectlyToSource = source.BindsDirectlyToSource;
                target.Converter = source.Converter;
                target.ConverterCulture = source.ConverterCulture;
                target.ConverterParameter = source.ConverterParameter;
                target.FallbackValue = source.FallbackValue;
                target.IsAsync = source.IsAsync;
                target.Mode = source.Mode;
                target.NotifyOnSourceUpdated = source.NotifyOnSourceUpdated;
                target.NotifyOnTargetUpdated = source.NotifyOnTargetUpdated;
                target.NotifyOnValidationError = source.NotifyOnValidationError;
                target.Path = source.Path;
                target.StringFormat = source.StringFormat;
                target.TargetNullValue = source.TargetNullValue;
                target.UpdateSourceExceptionFilter = source.UpdateSourceExceptionFilter;
                target.UpdateSourceTrigger = source.UpdateSourceTrigger;
                target.ValidatesOnDataErrors = source.ValidatesOnDataErrors;
                target.ValidatesOnExceptions = source.ValidatesOnExceptions;
                target.XPath = source.XPath;

                // The same ValidationRule instances are added to the copy, so both bindings share
                // them.
                foreach(ValidationRule rule in source.ValidationRules)
                {
                    target.ValidationRules.Add(rule);
                }

                // WPF allows only one of RelativeSource, ElementName and Source on a Binding.
                // Exactly one is copied, in that order of preference, and a binding with none of
                // them keeps resolving through DataContext.
                if(source.RelativeSource != null)
                {
                    target.RelativeSource = source.RelativeSource;
                }
                else if(!String.IsNullOrEmpty(source.ElementName))
                {
                    target.ElementName = source.ElementName;
                }
                else if(source.Source != null)
                {
                    target.Source = source.Source;
                }

                return target;
            }
            else if(bindingBase is MultiBinding)
            {
                var source = (MultiBinding)bindingBase;
                var target = new MultiBinding();
                target.BindingGroupName = source.BindingGroupName;
                target.Converter = source.Converter;
                target.ConverterCulture = source.ConverterCulture;
                target.ConverterParameter = source.ConverterParameter;
                target.FallbackValue = source.FallbackValue;
                target.Mode = source.Mode;
                target.NotifyOnSourceUpdated = source.NotifyOnSourceUpdated;
                target.NotifyOnTargetUpdated = source.NotifyOnTargetUpdated;
                target.NotifyOnValidationError = source.NotifyOnValidationError;
                target.StringFormat = source.StringFormat;
                target.TargetNullValue = source.TargetNullValue;
                target.UpdateSourceExceptionFilter = source.UpdateSourceExceptionFilter;
                target.UpdateSourceTrigger = source.UpdateSourceTrigger;
                target.ValidatesOnDataErrors = source.ValidatesOnDataErrors;
                target.ValidatesOnExceptions = source.ValidatesOnExceptions;

                foreach(ValidationRule rule in source.ValidationRules)
                {
                    target.ValidationRules.Add(rule);
                }

                // Child bindings are cloned recursively. A child of an unsupported type makes the
                // whole clone throw NotSupportedException.
                foreach(BindingBase binding in source.Bindings)
                {
                    target.Bindings.Add(CloneBinding(binding));
                }

                return target;
            }
            else if(bindingBase is PriorityBinding)
            {
                if(bindingBase is PriorityBinding)
                {
                    var source = (PriorityBinding)bindingBase;
                    var target = new PriorityBinding();
                    target.BindingGroupName = source.BindingGroupName;
                    target.FallbackValue = source.FallbackValue;
                    target.StringFormat = source.StringFormat;
                    // Only these four settings and the child bindings are carried over to the
                    // PriorityBinding copy.
                    target.TargetNullValue = source.TargetNullValue;

                    foreach(BindingBase binding in source.Bindings)
                    {
                        target.Bindings.Add(CloneBinding(binding));
                    }

                    return target;
                }
            }
            // Any other BindingBase subtype ends here. A null argument does too, because each "is"
            // test is false for null.
            throw new NotSupportedException("Failed to clone binding");
        }
    }
}
