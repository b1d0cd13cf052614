/*
 * Shows bound content in each cell as a Label drawn as a rounded badge with a fixed background
 * color and white bold text, in display and edit mode alike. The badge style is built once in code
 * and becomes the default ElementStyle. Each label then gets the column's alignments and its
 * bindable Foreground and Background on top of that style. CanFilter marks the column as
 * filterable and defaults to true.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Data;
using System.Windows.Media;


namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridLabelColumn : DataGridBoundColumn, IDataGridFilterableColumn
    {
        /// <summary>
        /// Built on first access and reused afterwards; the static constructor makes that first
        /// access.
        /// </summary>
        private static Style _DefaultElementStyle = null;
        public static Style DefaultElementStyle
        {
            get
            {
                if (_DefaultElementStyle == null)
                {
                    // The template is a Border with corner radius 3, a fixed background and 5
                    // units of left and right padding, holding a ContentPresenter whose text is
                    // white and bold.
                    BrushConverter converter = new BrushConverter();
                    ControlTemplate labelTemplate = new ControlTemplate(typeof(Label));
                    FrameworkElementFactory contentPresenter = new FrameworkElementFactory(typeof(ContentPresenter));
                    contentPresenter.SetValue(TextElement.ForegroundProperty, Brushes.White);
                    contentPresenter.SetValue(TextElement.FontWeightProperty, FontWeights.Bold);
                    FrameworkElementFactory border = new FrameworkElementFactory(typeof(Border));
                    border.SetValue(Border.CornerRadiusProperty, new CornerRadius(3));
                    border.SetValue(Border.BackgroundProperty, converter.ConvertFromString("#959ca6"));
                    border.SetValue(Border.SnapsToDevicePixelsProperty, true);
                    border.SetValue(Border.PaddingProperty, new Thickness(5, 0, 5, 0));
                    border.AppendChild(contentPresenter);
                    labelTemplate.VisualTree = border;
                    // Sealing the template and the style makes them read-only, so one instance can
                    // be shared by every column.
                    labelTemplate.Seal();

                    Style labelStyle = new Style(typeof(Label));
                    // Label-level setters give the shared cell margin, vertical centering and left
                    // alignment; column alignments set later as local values take precedence over
                    // these setters.
                    labelStyle.Setters.Add(new Setter(Label.MarginProperty, DataGridHelper.DefaultCellMargin));
                    labelStyle.Setters.Add(new Setter(Label.VerticalAlignmentProperty, System.Windows.VerticalAlignment.Center));
                    labelStyle.Setters.Add(new Setter(Label.HorizontalAlignmentProperty, System.Windows.HorizontalAlignment.Left));
                    labelStyle.Setters.Add(new Setter(Label.TemplateProperty, labelTemplate));
                    labelStyle.Seal();


                    _DefaultElementStyle = labelStyle;
                }

                return _DefaultElementStyle;
            }
        }

        #region Fields

        // Filtering
        private bool _CanFilter;

        // Label-specific Properties
        private HorizontalAlignment? _HorizontalAlignment;
        /// <summary>
        /// Null keeps the alignment from ElementStyle; see SyncProperties.
        /// </summary>
        private VerticalAlignment? _VerticalAlignment;

        /// <summary>
        /// Wrappers that hold the Foreground and Background bindings; the constructor creates them
        /// because the properties read and write their Value directly.
        /// </summary>
        protected DataGridColumnBinding _Foreground;
        protected DataGridColumnBinding _Background;

        #endregion Fields

        #region Properties

        #region Filtering Properties

        /// <summary>
        /// Set to true in the constructor.
        /// </summary>
        public bool CanFilter
        {
            get { return _CanFilter; }
            set { _CanFilter = value; }
        }

        #endregion Filtering Properties

        #region Label-specific Properties

        /// <summary>
        /// Text horizontal alignment
        /// </summary>
        public HorizontalAlignment? HorizontalAlignment
        {
            get { return _HorizontalAlignment; }
            set { _HorizontalAlignment = value; }
        }

        /// <summary>
        /// Text vertical alignment
        /// </summary>
        public VerticalAlignment? VerticalAlignment
        {
            get { return _VerticalAlignment; }
            set { _VerticalAlignment = value; }
        }

        /// <summary>
        /// Gets and sets the Foreground property.
        /// </summary>
        public BindingBase Foreground
        {
            get { return _Foreground.Value; }
            set { _Foreground.Value = value; }
        }

        /// <summary>
        /// Gets and sets the Background property.
        /// </summary>
        public BindingBase Background
        {
            get { return _Background.Value; }
            set { _Background.Value = value; }
        }

        #endregion Label-specific Properties

        #endregion Properties

        #region Constructors


        public DataGridLabelColumn() : base()
        {
            CanFilter = true;

            _Foreground = new DataGridColumnBinding(this);
            _Background = new DataGridColumnBinding(this);
        }

        static DataGridLabelColumn()
        {
            // Only ElementStyle gets a new default; editing cells use it as well, because
            // SyncProperties assigns ElementStyle to every label.
            ElementStyleProperty.OverrideMetadata(typeof(DataGridLabelColumn), new FrameworkPropertyMetadata(DefaultElementStyle));
        }

        #endregion Constructors

        #region Methods

        #region Abstract Method Implementations

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            return GenerateLabelElement(cell, dataItem, false);
        }

        /// <summary>
        /// Edit mode produces the same kind of Label as display mode.
        /// </summary>
        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            return GenerateLabelElement(cell, dataItem, true);
        }

        #endregion Abstract Method Implementations

        #region Protected Methods

        /// <summary>
        /// Reuses the Label already in the cell when there is one, otherwise creates one. It then
        /// binds Content through DataGridColumnBinding.ApplyDefaultBinding, hands the label to the
        /// Foreground and Background wrappers, and applies the style and alignments.
        /// </summary>
        protected FrameworkElement GenerateLabelElement(DataGridCell cell, object dataItem, bool isEditing)
        {
            Label label = cell.Content as Label;
            if (label == null)
            {
                label = new Label();
            }

            DataGridColumnBinding.ApplyDefaultBinding(this, label, ContentControl.ContentProperty);

            _Foreground.ApplyValue(label, Control.ForegroundProperty);
            _Background.ApplyValue(label, Control.BackgroundProperty);
            SyncProperties(label);

            return label;
        }

        /// <summary>
        /// The style is assigned first, and the alignments are set only when they have a value; as
        /// local values they override the default style's Left and Center setters. Example:
        /// VerticalAlignment = Bottom gives Bottom, while null keeps Center.
        /// </summary>
        protected void SyncProperties(Label lbl)
        {
            lbl.Style = ElementStyle;

            // Apply Labels specific properties
            if (HorizontalAlignment.HasValue) lbl.HorizontalAlignment = HorizontalAlignment.Value;

            if (VerticalAlignment.HasValue) lbl.VerticalAlignment = VerticalAlignment.Value;
        }

        #endregion Protected Methods

        #endregion Methods
    }
}
