/*
 * A ResourceDictionary that loads each resolved source Uri only once per process and shares the
 * result. The first instance that sets a given Uri loads it through base.Source and records itself
 * in a static map. Later instances with the same Uri add the recorded instance to their
 * MergedDictionaries instead of parsing it again. In design mode, caching is skipped and the
 * source loads normally.
 */
using System;
using System.Collections.Generic;
using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    public class SharedResourceDictionary : System.Windows.ResourceDictionary
    {

        public SharedResourceDictionary()
        {
        }


        /// <summary>
        /// Entries are added and never removed, so each first-loaded dictionary stays referenced
        /// for the life of the process.
        /// </summary>
        static public Dictionary<Uri, ResourceDictionary> _SharedDictionaries = new Dictionary<Uri, ResourceDictionary>();

        public Uri Source
        {
            get
            {
                // Only the instance that did the actual load has base.Source set. Instances that
                // merged a cached dictionary return null here.
                return base.Source;
            }
            set
            {
                if (IsInDesignMode)
                { 
                    base.Source = value; 
                    return;
                }

                LoadSharedDictionary(value);
            }
        }

        static bool IsInDesignMode
        {
            get
            {
                var dpRuntimeValue = System.ComponentModel.DependencyPropertyDescriptor.FromProperty(System.ComponentModel.DesignerProperties.IsInDesignModeProperty, typeof(System.Windows.DependencyObject));
                // The design-mode flag is read from the default value of the property's metadata
                // as registered for DependencyObject, not from any particular element.
                return Convert.ToBoolean(dpRuntimeValue.Metadata.DefaultValue);
            }
        }

        private void LoadSharedDictionary(Uri source)
        {
            // Prevent problems in the ./resources/themes path
            if (source != null)
            {
                // Rebuilt from OriginalString and resolved against the base Uri so equal targets give equal keys. A null
                // source reaches TryGetValue, which throws ArgumentNullException.
                source = new Uri(source.OriginalString, UriKind.RelativeOrAbsolute);
                // BaseUri comes from the XAML parser. Without it, a relative Uri stays relative
                // and is cached under its raw text.
                Uri baseUri = ((System.Windows.Markup.IUriContext)this).BaseUri;
                if (!source.IsAbsoluteUri && baseUri != null)
                {
                    source = new Uri(baseUri, source);
                }
            }
            ResourceDictionary dictTemp = null;

            if (!_SharedDictionaries.TryGetValue(source, out dictTemp))
            {
                base.Source = source;
                _SharedDictionaries.Add(source, this);
            }
            else
            {
                // Sharing means all these instances hold the same dictionary object, so a change
                // to its resources is seen wherever it is merged.
                this.MergedDictionaries.Add(dictTemp);
            }
        }
    }
}
