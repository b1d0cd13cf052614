/*
 * Maps view-model types to views by generating a DataTemplate for each pair from a XAML string and
 * storing it in a ResourceDictionary under a DataTemplateKey for the view-model type. Binding
 * fills the template text, parses it with a context that ties the vm and v prefixes to each type's
 * namespace and assembly, then adds or replaces the entry. Lookups read the same dictionary and
 * can instantiate the view.
 */
using System;
using ixdeMex.Framework.Core.MVVM;
using System.Windows;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.MVVM
{
    public class ViewBinder : IViewBinder
    {
        private readonly ResourceDictionary _ResourceDictionary;

        /// <summary>
        /// Doubled braces survive string.Format as literal braces; only the short type names fill
        /// the slots. Example: MainViewModel and MainView give DataType="{x:Type vm:MainViewModel}"
        /// containing &lt;v:MainView /&gt;.
        /// </summary>
        private static readonly string _XamlTemplate =
            "<DataTemplate DataType=\"{{x:Type vm:{0}}}\"><v:{1} /></DataTemplate>";

        /// <summary>
        /// Reads Application.Current.Resources, so an application must exist when this runs.
        /// </summary>
        public ViewBinder()
            : this(Application.Current.Resources)
        {
        }

        public ViewBinder(ResourceDictionary resourceDictionary)
        {
            _ResourceDictionary = resourceDictionary ?? throw new ArgumentNullException(nameof(resourceDictionary));
        }

        public DataTemplate GetTemplate(Type viewModelType)
        {
            var dataTemplateKey = new DataTemplateKey(viewModelType);
            // The as-cast yields null when no template is registered or the entry is another kind
            // of object.
            return _ResourceDictionary[dataTemplateKey] as DataTemplate;
        }

        public T GetView<T>(Type viewModelType) where T : DependencyObject

        {
            var dataTemplate = GetTemplate(viewModelType);
            if (dataTemplate != null)
                try
                {
                    // Each call builds a fresh view instance; a load exception or a result that is
                    // not T falls through to default.
                    object content = dataTemplate.LoadContent();
                    if (content is T)
                        return (T)content;
                }
                catch (Exception)
                {
                }

            return default;
        }

        public DataTemplate CreateTemplate(Type viewModelType, Type viewType)

        {
            var xaml = string.Format(_XamlTemplate, viewModelType.Name, viewType.Name);
            var parserContext = CreateParserContext(viewModelType, viewType);
            return (DataTemplate)XamlReader.Parse(xaml, parserContext);
        }

        protected ParserContext CreateParserContext(Type viewModelType, Type viewType)
        {
            var parserContext = new ParserContext
            {
                XamlTypeMapper = new XamlTypeMapper(new string[0])
            };
            // The prefixes resolve only together with the matching XmlnsDictionary entries below,
            // which map vm and v to namespace URIs of the same name.
            parserContext.XamlTypeMapper.AddMappingProcessingInstruction("vm", viewModelType.Namespace,
                viewModelType.Assembly.FullName);
            parserContext.XamlTypeMapper.AddMappingProcessingInstruction("v", viewType.Namespace,
                viewType.Assembly.FullName);
            parserContext.XmlnsDictionary.Add("", "http://schemas.microsoft.com/winfx/2006/xaml/presentation");
            parserContext.XmlnsDictionary.Add("x", "http://schemas.microsoft.com/winfx/2006/xaml");
            parserContext.XmlnsDictionary.Add("vm", "vm");
            parserContext.XmlnsDictionary.Add("v", "v");
            return parserContext;
        }

        public void BindView<TData, TView>()
        {
            BindView(typeof(TData), typeof(TView));
        }

        public void BindView(Type dataType, Type viewType)
        {
            var dataTemplateKey = new DataTemplateKey(dataType);
            var dataTemplate = CreateTemplate(dataType, viewType);
            // Add throws if the type is already bound; OverrideView replaces the entry instead.
            _ResourceDictionary.Add(dataTemplateKey, dataTemplate);
        }

        public void OverrideView<TData, TView>()
        {
            OverrideView(typeof(TData), typeof(TView));
        }

        public void OverrideView(Type dataType, Type viewType)
        {
            var dataTemplateKey = new DataTemplateKey(dataType);
            var dataTemplate = CreateTemplate(dataType, viewType);
            _ResourceDictionary[dataTemplateKey] = dataTemplate;
        }

        public AutoViewBinder AutoBind()
        {
            return new AutoViewBinder(this);
        }
    }
}
