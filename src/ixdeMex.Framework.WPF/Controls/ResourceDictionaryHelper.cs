/*
 * Loads a ResourceDictionary from this assembly on first request and caches it in the caller's
 * variable.
 */
using System;
using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    internal class ResourceDictionaryHelper
    {
        internal static ResourceDictionary EnsureLoaded(ref ResourceDictionary variable, string path)
        {
            if (variable == null)
            {
                // Path is appended directly after component, so it must begin with a slash, e.g.
                // /Themes/Generic.xaml.
                variable = new ResourceDictionary
                {
                    Source = new Uri(string.Format("pack://application:,,,/ixdeMex.Framework.WPF;component{0}", path), UriKind.RelativeOrAbsolute)
                };
            }

            return variable;
        }
    }
}
