using System.Collections.ObjectModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// A ContentControl that displays content based on a provided template that correlates to the type of a bound Content/SelectedValue
    /// </summary>
    /// <remarks></remarks>
    public class ContentSelector : ContentControl
    {
        //==================================== FIELDS


        private readonly DataTemplate _EmptyTemplate;
        /// <summary>
        /// Templates are matched with object.Equals against their Value, not by the value's type.
        /// </summary>
        private readonly ObservableCollection<ContentSelectorTemplate> _ContentTemplates;


        //==================================== DEPENDENCY PROPERTIES


        //---------- SelectedValue

        public static DependencyProperty SelectedValueProperty = DependencyProperty.Register("SelectedValue", typeof(object), typeof(ContentSelector), new FrameworkPropertyMetadata(null, OnSelectedValueChanged));


        //==================================== PROPERTIES


        public ObservableCollection<ContentSelectorTemplate> ContentTemplates
        {
            get
            {
                return _ContentTemplates;
            }
        }

        public object SelectedValue
        {
            get
            {
                return GetValue(SelectedValueProperty);
            }
            set
            {
                SetValue(SelectedValueProperty, value);
            }
        }


        //==================================== EVENTS


        public ContentSelector() : base()
        {
            // Set main content template
            _EmptyTemplate = new DataTemplate();
            _ContentTemplates = new ObservableCollection<ContentSelectorTemplate>();
            // Starts with an empty template, so nothing is shown until SelectedValue matches an
            // entry.
            ContentTemplate = _EmptyTemplate;
        }

        /// <summary>
        /// The static callback forwards to the virtual method, so subclasses can change how the
        /// template is picked.
        /// </summary>
        private static void OnSelectedValueChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ContentSelector)d).OnSelectedValueChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Runs only when SelectedValue changes. Adding to ContentTemplates afterwards does not
        /// re-pick the template. If several entries match, the first wins. A null SelectedValue
        /// matches an entry whose Value is null, and with no match the empty template is used.
        /// </summary>
        protected virtual void OnSelectedValueChanged(object oldValue, object newValue)
        {
            // Set to template for new value type, if it exists.
            // Otherwise, use the empty template.
            var template = ContentTemplates.Where(x => Equals(x.Value, newValue)).FirstOrDefault();
            ContentTemplate = template != null ? template : _EmptyTemplate;
        }
    }
}
