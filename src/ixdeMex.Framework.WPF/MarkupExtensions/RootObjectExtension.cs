using System;
using System.Windows.Markup;
using System.Xaml;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// Provides the RootObject within a xaml
    /// </summary>
    public class RootObjectExtension : MarkupExtension
    {
        /// <summary>
        /// Initializes a new Instance
        /// </summary>
        public RootObjectExtension() : base()
        {
            // EMPTY
        }

        /// <summary>
        /// Provides the RootObject
        /// </summary>
        /// <param name="serviceProvider"></param>
        /// <returns></returns>
        public override object ProvideValue(System.IServiceProvider serviceProvider)
        {
            // The root object provider is only offered while XAML is being loaded. Without it this
            // returns null rather than throwing.
            var provider = (IRootObjectProvider)serviceProvider.GetService(typeof(IRootObjectProvider));
            
            if (provider == null)
                return null;

            return provider.RootObject;
        }
    }
}
