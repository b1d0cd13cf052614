/*
 * Typed wrapper over IServiceProvider.GetService that casts the returned service to T for markup
 * extensions.
 */
using System;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    [StandardModule]
    public sealed class MarkupExtensionExtensions
    {
        public static T GetService<T>(IServiceProvider provider)
        {
            return (T)provider.GetService(typeof(T));
        }
    }
}
