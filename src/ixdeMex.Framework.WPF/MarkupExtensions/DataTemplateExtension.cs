/*
 * Markup extension that yields a DataTemplate whose content is an instance of ContentType. It
 * builds the template by formatting a small XAML string with the type's name and parsing it with a
 * prefix mapped to that type's namespace and assembly. Templates are cached by type in a static
 * dictionary shared by all instances, so later uses of the same type return the same template
 * object.
 */
using System;
using System.Windows;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    public class DataTemplateExtension : MarkupExtension
    {
        private System.Type _ContentType;

        private static readonly string _XamlTemplate = "<DataTemplate><v:{0} /></DataTemplate>";

        private static readonly System.Collections.Generic.Dictionary<Type, DataTemplate> _TemplateCache = new System.Collections.Generic.Dictionary<Type, DataTemplate>();

        public DataTemplateExtension()
        {
        }

        public DataTemplateExtension(Type contentType)
        {
            ContentType = contentType;
        }

        public System.Type ContentType
        {
            get { return _ContentType; }
            set { _ContentType = value; }
        }


        public override object ProvideValue(IServiceProvider serviceProvider)
        {
            // Without a ContentType the extension yields null rather than a template.
            if (ContentType == null) return null;

            DataTemplate cachedTemplate = null;

            if (!_TemplateCache.TryGetValue(ContentType, out cachedTemplate))
            {
                cachedTemplate = CreateDataTemplate(ContentType);
                _TemplateCache[ContentType] = cachedTemplate;
            }

            return cachedTemplate;
        }

        private DataTemplate CreateDataTemplate(Type viewType)
        {
            // For a type named OrderView this gives <DataTemplate><v:OrderView /></DataTemplate>.
            string xamlCode = string.Format(_XamlTemplate, viewType.Name);
            ParserContext parserContext = CreateParserContext(viewType);
            return (DataTemplate)XamlReader.Parse(xamlCode, parserContext);
        }

        private ParserContext CreateParserContext(Type viewType)
        {
            ParserContext parserContext = new ParserContext();

            parserContext.XamlTypeMapper = new XamlTypeMapper(new string[0]);
            // Maps prefix v to the view type's CLR namespace and assembly, so the short name
            // resolves to that type.
            parserContext.XamlTypeMapper.AddMappingProcessingInstruction("v", viewType.Namespace, viewType.Assembly.FullName);
            parserContext.XmlnsDictionary.Add("", "http://schemas.microsoft.com/winfx/2006/xaml/presentation");
            parserContext.XmlnsDictionary.Add("x", "http://schemas.microsoft.com/winfx/2006/xaml");
            parserContext.XmlnsDictionary.Add("v", "v");

            return parserContext;
        }
    }
}
