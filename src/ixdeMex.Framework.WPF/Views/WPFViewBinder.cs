/*
 * Maps view-model types to views by generating a DataTemplate for each pair and storing it in a
 * ResourceDictionary under the view model's DataTemplateKey, so WPF shows that view wherever the
 * view model appears as content. BindView builds each template through CreateTemplate, which fills
 * a XAML string and parses it with a context that maps the vm and v prefixes to each type's
 * namespace and assembly. BindViews and BindDefaultWPFViews both feed BindView. GetTemplate and
 * GetView read from the same dictionary, so bindings must exist before views are requested.
 */
using ixdeMex.Framework.Core.MVVM;
using System;
using System.Windows;
using System.Windows.Markup;

namespace ixdeMex.Framework.WPF.Views
{

    public class WPFViewBinder : IViewBinder
    {

        /// <summary>
        /// The doubled braces survive string.Format as the markup extension's braces; {0} and {1}
        /// take the simple type names, for example vm:NamePageViewModel and v:NamePageView.
        /// </summary>
        private static readonly string _XamlTemplate = "<DataTemplate DataType=\"{{x:Type vm:{0}}}\"><v:{1} /></DataTemplate>";
        private readonly ResourceDictionary _ResourceDictionary;

        /// <summary>
        /// Needs a running Application, because it reads Application.Current.Resources.
        /// </summary>
        public WPFViewBinder()
            : this(Application.Current.Resources)
        {
        }

        public WPFViewBinder(ResourceDictionary resourceDictionary)
        {
            if (resourceDictionary == null)
            {
                throw new ArgumentNullException(nameof(resourceDictionary));
            }
            this._ResourceDictionary = resourceDictionary;

        }

        public void RegisterViewProvider(IViewProvider viewProvider)
        {
            if (viewProvider == null)
            {
                throw new ArgumentNullException(nameof(viewProvider));
            }
            // The provider is stored under the IViewProvider type itself, and Add rejects a key
            // that is already present, so only one provider fits in a dictionary.
            var providerResourceKey = typeof(IViewProvider);
            this._ResourceDictionary.Add(providerResourceKey, viewProvider);
        }


        public void BindViews(ITypeProvider viewModelProvider, IViewModelViewMatcher viewMatcher)
        {

            if (viewModelProvider is null)
            {
                throw new ArgumentNullException(nameof(viewModelProvider));
            }

            if (viewMatcher is null)
            {
                throw new ArgumentNullException(nameof(viewMatcher));
            }

            foreach (var viewModelType in viewModelProvider.GetTypes())
            {
                // Model types for which the matcher returns null are skipped.
                var viewType = viewMatcher.GetViewType(viewModelType, null);
                if (viewType != null)
                {
                    this.BindView(viewModelType, viewType);
                }
            }

        }

        public void BindDefaultWPFViews()
        {

            IViewBinderExtensions.BindView<NamePageViewModel, NamePageView>(this);
            IViewBinderExtensions.BindView<DeletePageViewModel, DeletePageView>(this);
            // DoubleField and DoubleNullableField both use DoubleFieldView.
            IViewBinderExtensions.BindView<DoubleField, DoubleFieldView>(this);
            IViewBinderExtensions.BindView<DoubleNullableField, DoubleFieldView>(this);
            IViewBinderExtensions.BindView<ConfirmationPageViewModel, ConfirmationPageView>(this);
            IViewBinderExtensions.BindView<PaginationViewModel, PaginationView>(this);
            IViewBinderExtensions.BindView<SectionManagerViewModel, SectionManagerView>(this);
            IViewBinderExtensions.BindView<ItemActionPageViewModel, ItemActionPageView>(this);
            IViewBinderExtensions.BindView<HistoryNavigationViewModel, HistoryNavigationView>(this);
            IViewBinderExtensions.BindView<HistoryPageViewModel, HistoryPageView>(this);
            IViewBinderExtensions.BindView<ObservableAutoCompleteViewModel, ObservableAutoCompleteView>(this);
            IViewBinderExtensions.BindView<AutoCompleteViewModel, AutoCompleteView>(this);
            IViewBinderExtensions.BindView<StepsHostPageViewModel, StepsHostPageView>(this);

        }


        public DataTemplate GetTemplate(Type viewModelType)
        {
            var key = new DataTemplateKey(viewModelType);
            // The as cast gives null when the stored value is not a DataTemplate.
            return this._ResourceDictionary[key] as DataTemplate;
        }

        public DataTemplate CreateTemplate(Type viewModelType, Type viewType)
        {
            var xaml = string.Format(_XamlTemplate, viewModelType.Name, viewType.Name);
            var parserContext = this.CreateParserContext(viewModelType, viewType);
            return (DataTemplate)XamlReader.Parse(xaml, parserContext);
        }


        private ParserContext CreateParserContext(Type viewModelType, Type viewType)
        {
            var parserContext = new ParserContext();
            // No assemblies are listed here; types resolve through the two mapping instructions
            // below.
            parserContext.XamlTypeMapper = new XamlTypeMapper(new string[0]);
            parserContext.XamlTypeMapper.AddMappingProcessingInstruction("vm", viewModelType.Namespace, viewModelType.Assembly.FullName);
            parserContext.XamlTypeMapper.AddMappingProcessingInstruction("v", viewType.Namespace, viewType.Assembly.FullName);
            parserContext.XmlnsDictionary.Add("", "http://schemas.microsoft.com/winfx/2006/xaml/presentation");
            parserContext.XmlnsDictionary.Add("x", "http://schemas.microsoft.com/winfx/2006/xaml");
            // The vm and v namespace values are the same keys as the mapping instructions above,
            // which lets the parser find vm:Name in the view model's namespace and assembly.
            parserContext.XmlnsDictionary.Add("vm", "vm");
            parserContext.XmlnsDictionary.Add("v", "v");

            return parserContext;
        }

        public void BindView(Type viewModelType, Type viewType)
        {

            var key = new DataTemplateKey(viewModelType);
            var template = this.CreateTemplate(viewModelType, viewType);
            // The indexer replaces any earlier template for the same view model, so the last
            // binding wins.
            this._ResourceDictionary[key] = template;
        }

        public object GetView(Type viewModelType)
        {
            var template = this.GetTemplate(viewModelType);
            if (template != null)
            {
                try
                {
                    // LoadContent builds a new view instance on each call; a missing template or a
                    // failed load returns null.
                    return template.LoadContent();
                }
                catch (Exception)
                {
                }
            }

            return null;
        }


    }


}
