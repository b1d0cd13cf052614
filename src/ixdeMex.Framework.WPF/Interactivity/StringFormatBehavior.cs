/*
 * Adds an attached Format property that applies a string format to a TextBlock's bound Text. When
 * Format changes, the existing Text binding is rebuilt through CloneBinding with the new value as
 * its StringFormat and set back on the element.
 */
using System.Windows;
using Microsoft.VisualBasic.CompilerServices;
using ixdeMex.Framework.WPF.Helpers;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class StringFormatBehavior
    {
        public static readonly DependencyProperty FormatProperty =
            DependencyProperty.RegisterAttached("Format", typeof(string), typeof(StringFormatBehavior),
                new FrameworkPropertyMetadata(null, OnFormatChanged));

        public static string GetFormat(DependencyObject d) => Conversions.ToString(d.GetValue(FormatProperty));

        public static void SetFormat(DependencyObject d, string value) => d.SetValue(FormatProperty, value);

        private static void OnFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            if (d is FrameworkElement)
            {
                var fe = (FrameworkElement)d;
                // Stays null for anything other than a TextBlock, so those elements are ignored.
                DependencyProperty targetProperty = null;

                if (d is TextBlock)
                {
                    targetProperty = TextBlock.TextProperty;
                }

                if (targetProperty != null)
                {
                    var bindingExpression = fe.GetBindingExpression(targetProperty);
                    // Format takes effect only if Text is already bound when it changes; otherwise
                    // nothing happens.
                    if (bindingExpression == null)
                    {
                        return;
                    }

                    // A binding that is already in use cannot be changed, so a new binding is
                    // built and then replaces the old one.
                    var bindingBase = bindingExpression.ParentBinding.CloneBinding();
                    bindingBase.StringFormat = Conversions.ToString(e.NewValue);
                    fe.SetBinding(targetProperty, bindingBase);
                }
            }
        }
    }
}
