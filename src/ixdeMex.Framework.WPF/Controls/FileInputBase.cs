using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Represents a base class for file input controls. Provides functionality for specifying a watermark and a watermark template,
    /// DisplayClearButton properties, a clear button and a clear command.
    /// </summary>
    public class FileInputBase : Button
    {

        #region Fields

        /// <summary>
        /// Shared routed command; each instance binds it in its constructor, so a Clear raised
        /// inside a control reaches that control's own Clear_Executed.
        /// </summary>
        public static readonly System.Windows.Input.ICommand Clear = new RoutedCommand();

        public static readonly DependencyProperty WatermarkProperty = DependencyProperty.Register("Watermark", typeof(object), typeof(FileInputBase), new UIPropertyMetadata(null));

        public static readonly DependencyProperty WatermarkTemplateProperty = DependencyProperty.Register("WatermarkTemplate", typeof(System.Windows.DataTemplate), typeof(FileInputBase), new UIPropertyMetadata(null));

        /// <summary>
        /// Defaults to false, so the clear button stays hidden unless it is turned on.
        /// </summary>
        public static readonly DependencyProperty DisplayClearButtonProperty = DependencyProperty.Register("DisplayClearButton", typeof(bool), typeof(FileInputBase), new PropertyMetadata(false));

        #endregion

        #region Constructors

        /// <summary>
        /// Instantiates a new <see cref="FileInputBase"/> item.
        /// </summary>
        public FileInputBase() : base() => CommandBindings.Add(new CommandBinding(Clear, Clear_Executed));

        #endregion

        #region Properties

        /// <summary>
        /// Gets an enumerator of available logical children.
        /// </summary>
        protected override System.Collections.IEnumerator LogicalChildren
        {
            get
            {
                if (Header is not null)
                    yield return this.Header;
                if (Footer is not null)
                    yield return this.Footer;
                {
                    // Header and footer are yielded before the content and other children from the
                    // base enumerator; each is yielded only when non-null.
                    var withBlock = base.LogicalChildren;
                    while (withBlock.MoveNext())
                        yield return withBlock.Current;
                }
            }
        }


        /// <summary>
        /// Gets or sets the watermark (placeholder) text.
        /// </summary>
        public object Watermark { get => GetValue(WatermarkProperty); set => SetValue(WatermarkProperty, RuntimeHelpers.GetObjectValue(value)); }

        /// <summary>
        /// Gets or sets the watermark (placeholder) template.
        /// </summary>
        public DataTemplate WatermarkTemplate { get => (DataTemplate)GetValue(WatermarkTemplateProperty); set => SetValue(WatermarkTemplateProperty, value); }

        /// <summary>
        /// Gets or sets whether the template shows the clear button; the command works whether or
        /// not the button is shown.
        /// </summary>
        public bool DisplayClearButton { get => Conversions.ToBoolean(GetValue(DisplayClearButtonProperty)); set => SetValue(DisplayClearButtonProperty, value); }

        /// <summary>
        /// Gets or sets the header part of the layout.
        /// </summary>
        public object Header { get => GetValue(HeaderProperty); set => SetValue(HeaderProperty, RuntimeHelpers.GetObjectValue(value)); }

        /// <summary>
        /// Identifies the <see cref="Header"/> dependency property.
        /// </summary>
        public static DependencyProperty HeaderProperty = HeaderedContentControl.HeaderProperty.AddOwner(typeof(FileInputBase), new FrameworkPropertyMetadata(null, OnHeaderChanged));

        private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (FileInputBase)d;
            // HasHeader is set from the new value before the hook runs, so a null header clears it
            // again.
            c.SetValue(HasHeaderPropertyKey, e.NewValue is not null);
            c.OnHeaderChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Called when the <see cref="Header"/> dependency property is changed.
        /// </summary>
        /// <param name="oldHeader">Old value of the <see cref="Header"/> dependency property.</param>
        /// <param name="newHeader">New value of the <see cref="Header"/> dependency property.</param>
        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            // Old header is removed from the logical tree before the new one is added, so moving a
            // header out and back in leaves one parent.
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldHeader));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newHeader));
        }

        /// <summary>
        /// Readonly property that determines if the <see cref="Header"/> dependency property has been set.
        /// </summary>
        public bool HasHeader
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasHeaderProperty));
            }

            private set
            {
                SetValue(HasHeaderPropertyKey, value);
            }
        }

        /// <summary>
        /// Must stay declared before HasHeaderProperty, because static initialisers run in text
        /// order and that field reads this key.
        /// </summary>
        private static DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(FileInputBase), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the <see cref="HasHeader"/> dependency property.
        /// </summary>
        public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

        /// <summary>
        /// Gets or sets a data template used to display the header part of the layout.
        /// </summary>
        public System.Windows.DataTemplate HeaderTemplate
        {
            get
            {
                return (System.Windows.DataTemplate)GetValue(HeaderTemplateProperty);
            }

            set
            {
                SetValue(HeaderTemplateProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="HeaderTemplate"/> dependency property.
        /// </summary>
        public static DependencyProperty HeaderTemplateProperty = HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(FileInputBase), new FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));

        private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (FileInputBase)d;
            c.OnHeaderTemplateChanged((System.Windows.DataTemplate)e.OldValue, (System.Windows.DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Called when the <see cref="HeaderTemplate"/> dependency property is changed.
        /// </summary>
        /// <param name="oldHeaderTemplate">Old value of the <see cref="HeaderTemplate"/> dependency property.</param>
        /// <param name="newHeaderTemplate">New value of the <see cref="HeaderTemplate"/> dependency property.</param>
        protected virtual void OnHeaderTemplateChanged(System.Windows.DataTemplate oldHeaderTemplate, System.Windows.DataTemplate newHeaderTemplate)
        {
        }

        /// <summary>
        /// Gets or sets a data template selector that chooses between one or more header templates to display the header part of the layout.
        /// </summary>
        public System.Windows.Controls.DataTemplateSelector HeaderTemplateSelector
        {
            get
            {
                return (System.Windows.Controls.DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty);
            }

            set
            {
                SetValue(HeaderTemplateSelectorProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="HeaderTemplateSelector"/> dependency property.
        /// </summary>
        public static DependencyProperty HeaderTemplateSelectorProperty = HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(FileInputBase), new FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));

        private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (FileInputBase)d;
            c.OnHeaderTemplateSelectorChanged((System.Windows.Controls.DataTemplateSelector)e.OldValue, (System.Windows.Controls.DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Called when the <see cref="HeaderTemplateSelector"/> dependency property is changed.
        /// </summary>
        /// <param name="oldHeaderTemplateSelector">Old value of the <see cref="HeaderTemplateSelector"/> dependency property.</param>
        /// <param name="newHeaderTemplateSelector">New value of the <see cref="HeaderTemplateSelector"/> dependency property.</param>
        protected virtual void OnHeaderTemplateSelectorChanged(System.Windows.Controls.DataTemplateSelector oldHeaderTemplateSelector, System.Windows.Controls.DataTemplateSelector newHeaderTemplateSelector)
        {
        }

        /// <summary>
        /// Gets or sets a output string format of the <see cref="Header"/> dependency property.
        /// </summary>
        public string HeaderStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(HeaderStringFormatProperty));
            }

            set
            {
                SetValue(HeaderStringFormatProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="HeaderStringFormat"/> dependency property.
        /// </summary>
        public static DependencyProperty HeaderStringFormatProperty = HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(FileInputBase), new FrameworkPropertyMetadata(null, OnHeaderStringFormatChanged));

        private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (FileInputBase)d;
            c.OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Called when the <see cref="HeaderStringFormat"/> dependency property is changed.
        /// </summary>
        /// <param name="oldHeaderStringFormat">Old value of the <see cref="HeaderStringFormat"/> dependency property.</param>
        /// <param name="newHeaderStringFormat">New value of the <see cref="HeaderStringFormat"/> dependency property.</param>
        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }

        /// <summary>
        /// Gets or sets the footer part of the layout.
        /// </summary>
        public object Footer { get => GetValue(FooterProperty); set => SetValue(FooterProperty, RuntimeHelpers.GetObjectValue(value)); }

        /// <summary>
        /// Identifies the <see cref="Footer"/> dependency property.
        /// </summary>
        public static DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(FileInputBase), new FrameworkPropertyMetadata(null, OnFooterChanged));

        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (FileInputBase)d;
            // HasFooter follows whether the new footer is non-null, updated before the hook runs.
            c.SetValue(HasFooterPropertyKey, e.NewValue is not null);
            c.OnFooterChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Called when the <see cref="Footer"/> dependency property is changed.
        /// </summary>
        /// <param name="oldFooter">Old value of the <see cref="Footer"/> dependency property.</param>
        /// <param name="newFooter">New value of the <see cref="Footer"/> dependency property.</param>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            // Same order as for the header: detach the old footer first, then attach the new one.
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldFooter));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newFooter));
        }

        /// <summary>
        /// Readonly property that determines if the <see cref="Footer"/> dependency property has been set.
        /// </summary>
        public bool HasFooter
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasFooterProperty));
            }

            private set
            {
                SetValue(HasFooterPropertyKey, value);
            }
        }

        /// <summary>
        /// Must stay declared before HasFooterProperty, which reads this key during static
        /// initialisation.
        /// </summary>
        private static DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(FileInputBase), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the <see cref="HasFooter"/> dependency property.
        /// </summary>
        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

        /// <summary>
        /// Gets or sets a data template used to display the footer part of the layout.
        /// </summary>
        public System.Windows.DataTemplate FooterTemplate
        {
            get
            {
                return (System.Windows.DataTemplate)GetValue(FooterTemplateProperty);
            }

            set
            {
                SetValue(FooterTemplateProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="FooterTemplate"/> dependency property.
        /// </summary>
        public static DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(FileInputBase), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));

        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (FileInputBase)d;
            c.OnFooterTemplateChanged((System.Windows.DataTemplate)e.OldValue, (System.Windows.DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Called when the <see cref="FooterTemplate"/> dependency property is changed.
        /// </summary>
        /// <param name="oldFooterTemplate">Old value of the <see cref="FooterTemplate"/> dependency property.</param>
        /// <param name="newFooterTemplate">New value of the <see cref="FooterTemplate"/> dependency property.</param>
        protected virtual void OnFooterTemplateChanged(System.Windows.DataTemplate oldFooterTemplate, System.Windows.DataTemplate newFooterTemplate)
        {
        }

        /// <summary>
        /// Gets or sets a data template selector that chooses between one or more content templates to display the footer part of the layout.
        /// </summary>
        public System.Windows.Controls.DataTemplateSelector FooterTemplateSelector
        {
            get
            {
                return (System.Windows.Controls.DataTemplateSelector)GetValue(FooterTemplateSelectorProperty);
            }

            set
            {
                SetValue(FooterTemplateSelectorProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="FooterTemplateSelector"/> dependency property.
        /// </summary>
        public static DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(FileInputBase), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));

        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (FileInputBase)d;
            c.OnFooterTemplateSelectorChanged((System.Windows.Controls.DataTemplateSelector)e.OldValue, (System.Windows.Controls.DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Called when the <see cref="FooterTemplateSelector"/> dependency property is changed.
        /// </summary>
        /// <param name="oldFooterTemplateSelector">Old value of the <see cref="FooterTemplateSelector"/> dependency property.</param>
        /// <param name="newFooterTemplateSelector">New value of the <see cref="FooterTemplateSelector"/> dependency property.</param>
        protected virtual void OnFooterTemplateSelectorChanged(System.Windows.Controls.DataTemplateSelector oldFooterTemplateSelector, System.Windows.Controls.DataTemplateSelector newFooterTemplateSelector)
        {
        }

        /// <summary>
        /// Gets or sets a output string format of the <see cref="Footer"/> dependency property.
        /// </summary>
        public string FooterStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(FooterStringFormatProperty));
            }

            set
            {
                SetValue(FooterStringFormatProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="FooterStringFormat"/> dependency property.
        /// </summary>
        public static DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(FileInputBase), new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));

        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (FileInputBase)d;
            c.OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Called when the <see cref="FooterStringFormat"/> dependency property is changed.
        /// </summary>
        /// <param name="oldFooterStringFormat">Old value of the <see cref="FooterStringFormat"/> dependency property.</param>
        /// <param name="newFooterStringFormat">New value of the <see cref="FooterStringFormat"/> dependency property.</param>
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Triggered when the clear commands fires.
        /// </summary>
        protected virtual void Clear_Executed(object sender, ExecutedRoutedEventArgs e)
        {
        }

        #endregion

    }
}
