using System;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// Helper binding to allow MaxValue as a binding value
    /// </summary>
    public class SpanAllExtension : MarkupExtension
    {
        public SpanAllExtension() : base()
        {
        }

        public override object ProvideValue(System.IServiceProvider serviceProvider)
        {
            // A Grid span larger than its row or column count covers all the remaining ones.
            return int.MaxValue;
        }
    }
}
