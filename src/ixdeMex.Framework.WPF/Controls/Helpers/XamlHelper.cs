using System.IO;
using System.Windows.Markup;
using System.Xml.Linq;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    /// <summary>
    /// Provides helper methods to deal with XAML documents.
    /// </summary>
    public sealed class XamlHelper
    {
        /// <summary>
        /// Prevents a default instance of the <see cref="XamlHelper"/> class from being created.
        /// </summary>
        private XamlHelper()
        {
        }

        /// <summary>
        /// Parses an xml document provided as a <see cref="XElement"/> into an instance of <typeparamref name="T"/>.
        /// </summary>
        /// <typeparam name="T">The expected type of the parsed instance.</typeparam>
        /// <param name="xaml">The xml document.</param>
        /// <returns>An instance of <typeparamref name="T"/>.</returns>
        public static T Parse<T>(XElement xaml)
        {
            return Parse<T>(xaml.ToString());
        }

        /// <summary>
        /// Parses an xml document provided as a <see cref="string"/> into an instance of <typeparamref name="T"/>.
        /// </summary>
        /// <typeparam name="T">The expected type of the parsed instance.</typeparam>
        /// <param name="xaml">The xml document.</param>
        /// <returns>An instance of <typeparamref name="T"/>.</returns>
        public static T Parse<T>(string xaml)
        {
            var ctx = new ParserContext();
            var assemblyName = typeof(XamlHelper).Assembly.FullName;
            // An empty assembly list means only the mappings added below resolve custom prefixes.
            ctx.XamlTypeMapper = new XamlTypeMapper(new string[] { });
            ctx.XamlTypeMapper.AddMappingProcessingInstruction("controls", "ixdeMex.Framework.WPF.Controls", assemblyName);
            ctx.XamlTypeMapper.AddMappingProcessingInstruction("styles", "ixdeMex.Framework.WPF.Styles", assemblyName);
            // The empty prefix makes the standard presentation namespace the default, so markup
            // may use unprefixed elements without declaring xmlns.
            ctx.XmlnsDictionary.Add("", "http://schemas.microsoft.com/winfx/2006/xaml/presentation");
            ctx.XmlnsDictionary.Add("x", "http://schemas.microsoft.com/winfx/2006/xaml");
            // The "controls" and "styles" prefixes map to the processing-instruction names above,
            // which tie them to the two namespaces in this assembly.
            ctx.XmlnsDictionary.Add("controls", "controls");
            ctx.XmlnsDictionary.Add("styles", "styles");
            // The cast throws when the root element does not produce a T; unlike XamlClone, this
            // method does not return default.
            return (T)XamlReader.Parse(xaml, ctx);
        }

        /// <summary>
        /// Performs a clone using arbitrary Xaml serialization
        /// </summary>
        /// <typeparam name="T">Clone Parameter Type if copy fails</typeparam>
        /// <param name="original">Object to clone</param>
        /// <returns>Object of same type as original</returns>
        public static T XamlClone<T>(T original) where T : class
        {
            T result;
            if (original is null)
            {
                result = default;
            }
            else
            {
                object obj;
                MemoryStream stream = new MemoryStream();
                try
                {
                    XamlWriter.Save(original, stream);
                    // The stream is rewound because saving leaves its position at the end, and
                    // loading from there would read nothing.
                    stream.Seek(0L, SeekOrigin.Begin);
                    obj = XamlReader.Load(stream);
                }
                finally
                {
                    if (stream != null)
                    {
                        stream.Dispose();
                    }
                }

                // A load result that is not a T yields null rather than an exception, and a null
                // input returns null as well.
                if (obj is T)
                {
                    result = (T)obj;
                }
                else
                {
                    result = default;
                }
            }

            return result;
        }
    }
}
