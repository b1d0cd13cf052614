using System;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// Helper binding to allow MaxValue as a binding value
    /// </summary>
    public class MaxAlternationExtension : MarkupExtension
    {
        public MaxAlternationExtension() : base()
        {
        }

        public override object ProvideValue(System.IServiceProvider serviceProvider)
        {
            // Lets XAML set an Int32 property to its largest value without writing the number.
            return int.MaxValue;
        }
    }
}
