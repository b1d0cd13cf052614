/*
 * Turns changes of a dependency property on a WPF object into an observable stream.
 * WhenPropertyValueChanged compiles the property expression, finds the matching static dependency
 * property by reflection and gets its descriptor. Each subscriber attaches its own value-changed
 * handler, which re-reads the value through the compiled expression, and disposing the
 * subscription removes that handler.
 */
using System;
using System.ComponentModel;
using System.Linq.Expressions;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.Reflection;
using System.Windows;

using ixdeMex.Framework.Core.Utilities;

namespace System.Windows
{
    public static class DependencyObjectObservables
    {
        public static IObservable<TValue> WhenPropertyValueChanged<TSource, TValue>(this TSource source, Expression<Func<TSource, TValue>> propertyExpression)
            where TSource : DependencyObject
        {
            var func = propertyExpression.Compile();
            var type = typeof(TSource);
            var propertyName = PropertyHelper.ExtractPropertyName(propertyExpression, false);
            var dependencyProperty = GetDependencyProperty(type, propertyName);
            var descriptor = DependencyPropertyDescriptor.FromProperty(dependencyProperty, type);
            if (descriptor == null)
                throw new NullReferenceException("Couldn't find dependency property " + propertyName + " on " + type.Name);

            var obsPropertyChanged = Observable.Create<TValue>(subj =>
            {
                EventHandler handler = (o, e) =>
                {
                    var newValue = func(source);
                    subj.OnNext(newValue);
                };
                descriptor.AddValueChanged(source, handler);
                return Disposable.Create(() => descriptor.RemoveValueChanged(source, handler));
            });

            // Defer reads the starting value when someone subscribes rather than when this method
            // runs, so each subscriber first gets the value at that moment and then every later
            // change.
            return Observable.Defer(() => obsPropertyChanged.StartWith(func(source)));
        }

        private static DependencyProperty GetDependencyProperty(Type type, string propertyName)
        {
            // FlattenHierarchy lets static members declared on base classes be found as well.
            BindingFlags bindingFlags = BindingFlags.Static | BindingFlags.FlattenHierarchy | BindingFlags.Public;

            // For example, "Width" is looked up as "WidthProperty".
            var fieldName = $"{propertyName}Property";
            FieldInfo? fieldInfo = type.GetField(fieldName, bindingFlags);
            if (fieldInfo != null)
            {
                var ret = (DependencyProperty)fieldInfo.GetValue(null);
                return ret;
            }

            // If there is no such field, a static property with the same name is tried, and null
            // is returned when neither exists.
            PropertyInfo? pi = type.GetProperty(fieldName, bindingFlags);
            if (pi != null)
            {
                var ret = (DependencyProperty)pi.GetValue(null);
                return ret;
            }

            return null;
        }
    }
}
