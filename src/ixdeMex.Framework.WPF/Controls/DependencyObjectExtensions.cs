/*
 * Static helpers for WPF dependency objects. They check for design mode, detach a child element
 * from whichever kind of container holds it, and expose a property's values as an observable
 * sequence. They also report whether a dependency property's effective value comes from its
 * default, from a local set, or from elsewhere, using the base value source WPF reports.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Linq.Expressions;
using ixdeMex.Framework.Core.Utilities;
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.ComponentModel;

namespace ixdeMex.Framework.WPF.Controls
{
    public sealed class DependencyObjectExtensions
    {


        public static bool IsInDesignMode(DependencyObject target)
        {
            return DesignerProperties.GetIsInDesignMode(target);
        }

        /// <summary>
        /// Only the four container kinds below are handled; for any other parent the call does
        /// nothing, and single-child parents are cleared only when they hold this exact child.
        /// </summary>
        public static void RemoveChild(DependencyObject parent, UIElement child)
        {
            if (parent is Panel panel)
            {
                panel.Children.Remove(child);
            }
            else if (parent is Decorator decorator)
            {
                if (decorator.Child == child)
                {
                    decorator.Child = null;
                }
            }
            else if (parent is ContentPresenter contentPresenter)
            {
                if (contentPresenter.Content == child)
                {
                    contentPresenter.Content = null;
                }
            }
            else if (parent is ContentControl contentControl && contentControl.Content == child)
            {
                contentControl.Content = null;
            }
        }

        public static IObservable<TValue> WhenPropertyValueChanged<TSource, TValue>(TSource target, Expression<Func<TSource, TValue>> propertyExpression) where TSource : DependencyObject
        {
            string propertyName = PropertyHelper.ExtractPropertyName(propertyExpression, false);
            // The starting value is read per subscription, so a late subscriber first receives the
            // value the property has then.
            var getter = propertyExpression.Compile();
            // Each subscriber gets its own notifier and handler; disposing the subscription
            // detaches the handler and disposes the notifier together.
            var changes = Observable.Create<TValue>(x =>
                {
                    var notifier = new PropertyChangeNotifier(target, propertyName);
                    void HandleValueChanged(object s, ValueChangedEventArgs e)
                    {
                        // The cast assumes the reported new value is a TValue.
                        x.OnNext((TValue)e.NewValue);
                    }

                    notifier.ValueChanged += HandleValueChanged;
                    var unsubscriber = Disposable.Create(() =>
                    {
                        notifier.ValueChanged -= HandleValueChanged;
                    });
                    return new CompositeDisposable(notifier, unsubscriber);
                });
            return Observable.Defer(() => changes.StartWith(getter(target)));
        }

        /// <summary>
        /// Because inheritance is not counted here, a value inherited from an ancestor makes this
        /// return false.
        /// </summary>
        public static bool HasDefaultValue(DependencyObject d, DependencyProperty dp)
        {
            return HasDefaultOrInheritedValue(d, dp, false, true);
        }

        /// <summary>
        /// Any base source other than Default, such as Local, Inherited or a style setter, makes
        /// this true.
        /// </summary>
        public static bool HasNonDefaultValue(DependencyObject d, DependencyProperty dp)
        {
            return !HasDefaultOrInheritedValue(d, dp, false, true);
        }

        /// <summary>
        /// For example, a value set directly on the element returns true, while one supplied by a
        /// style or template returns false.
        /// </summary>
        public static bool HasDefaultOrLocalValue(DependencyObject d, DependencyProperty dp)
        {
            ValueSource source = DependencyPropertyHelper.GetValueSource(d, dp);
            if (source.BaseValueSource == BaseValueSource.Default)
            {
                return true;
            }

            return source.BaseValueSource == BaseValueSource.Local;
        }

        /// <summary>
        /// Returns true for a Default base source, and for Inherited only when checkInherited is
        /// true.
        /// </summary>
        private static bool HasDefaultOrInheritedValue(DependencyObject d, DependencyProperty dp, bool checkInherited, bool ignoreModifiers)
        {
            var source = DependencyPropertyHelper.GetValueSource(d, dp);
            if ((source.BaseValueSource == BaseValueSource.Default) || (checkInherited && (source.BaseValueSource == BaseValueSource.Inherited)))
            {
                return true;
            }

            return false;
        }
    }
}
