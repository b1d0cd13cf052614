/*
 * Renders a data grid cell as a hyperlink that runs a bound command instead of navigating. The
 * display element and the editing element both start as the base hyperlink column's TextBlock, and
 * GenerateTextBlock then rewires it. It clears the NavigateUri binding and applies the stored
 * Command, CommandParameter and IsEnabled bindings to the Hyperlink. It then copies the string
 * format onto the inner ContentPresenter and applies the optional weight, alignment and tooltip
 * settings held on the column.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// A Datagrid column that shows a hyperlink. A hyperlink can have a command binding attached in case the hyperlink should not navigate to an URI.
    /// </summary>
    public class DataGridHyperlinkColumn : System.Windows.Controls.DataGridHyperlinkColumn, IDataGridSourceColumn, IDataGridFilterableColumn
    {

        #region "Members"

        /// <summary>
        /// The grid this column serves, exposed through IDataGridSourceColumn; this class only
        /// stores it and never reads it.
        /// </summary>
        private DataGrid _DataGridSourceOwner; // As DataGrid

        /// <summary>
        /// Nullable layout settings: null means leave the generated TextBlock as its style made it,
        /// and SyncProperties copies only the ones that have a value.
        /// </summary>
        private FontWeight? _FontWeight;
        private HorizontalAlignment? _HorizontalAlignment;
        private VerticalAlignment? _VerticalAlignment;

        // Filtering
        private bool _CanFilter;

        // bindable props
        protected DataGridColumnBinding _Command;
        protected DataGridColumnBinding _CommandParameter;
        protected DataGridColumnBinding _IsEnabled;

        #endregion

        #region "Construction"

        public DataGridHyperlinkColumn()
        {
            // Filtering is on unless turned off, and the three binding wrappers are created here
            // so the Command, CommandParameter and IsEnabled properties always have a wrapper to
            // read and write.
            CanFilter = true; // Set default
                              // instantiate bindable props

            _Command = new DataGridColumnBinding(this);
            _CommandParameter = new DataGridColumnBinding(this);
            _IsEnabled = new DataGridColumnBinding(this);
        }

        #endregion

        static DataGridHyperlinkColumn()
        {
            // ToolTip is registered as a dependency property owned by this column, so it can be
            // set or bound on the column. SyncProperties copies its current value onto each
            // hyperlink once, when the cell element is generated.
            ToolTipProperty = DependencyProperty.Register("ToolTip", typeof(object), typeof(DataGridHyperlinkColumn));

            // Prepare default column style
            ElementStyleProperty.OverrideMetadata(typeof(DataGridHyperlinkColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridHyperlinkColumn")));
        }



        #region "Properties"

        public DataGrid DataGridSourceOwner
        {
            get
            {
                return _DataGridSourceOwner;
            }

            set
            {
                _DataGridSourceOwner = value;
            }
        }

        public FontWeight? FontWeight
        {
            get
            {
                return _FontWeight;
            }

            set
            {
                _FontWeight = value;
            }
        }

        public HorizontalAlignment? HorizontalAlignment
        {
            get
            {
                return _HorizontalAlignment;
            }

            set
            {
                _HorizontalAlignment = value;
            }
        }

        public VerticalAlignment? VerticalAlignment
        {
            get
            {
                return _VerticalAlignment;
            }

            set
            {
                _VerticalAlignment = value;
            }
        }

        public bool CanFilter
        {
            get
            {
                return _CanFilter;
            }

            set
            {
                _CanFilter = value;
            }
        }

        /// <summary>
        /// The getter and setter pass straight through to the wrapper created in the constructor,
        /// so the wrapper is never null here.
        /// </summary>
        public BindingBase Command
        {
            get
            {
                return _Command.Value;
            }

            set
            {
                _Command.Value = value;
            }
        }

        public BindingBase CommandParameter
        {
            get
            {
                return _CommandParameter.Value;
            }

            set
            {
                _CommandParameter.Value = value;
            }
        }

        public BindingBase IsEnabled
        {
            get
            {
                return _IsEnabled.Value;
            }

            set
            {
                _IsEnabled.Value = value;
            }
        }

        public static readonly DependencyProperty ToolTipProperty;
        public object ToolTip
        {
            get
            {
                return GetValue(ToolTipProperty);
            }
            set
            {
                SetValue(ToolTipProperty, value);
            }
        }
        #endregion

        #region "Methods"

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            return GenerateTextBlock(cell, dataItem, false);
        }

        /// <summary>
        /// Editing builds the same hyperlink element as display, so a cell in edit mode still shows
        /// a clickable link rather than an input control.
        /// </summary>
        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            return GenerateTextBlock(cell, dataItem, true);
        }

        protected virtual FrameworkElement GenerateTextBlock(DataGridCell cell, object dataItem, bool isEditing)
        {
            // The base builds a TextBlock whose first inline is the Hyperlink, and the casts here
            // rely on that shape. The base also binds NavigateUri from the column Binding, and
            // clearing that binding below leaves the command as the click action.
            var e = (TextBlock)base.GenerateElement(cell, dataItem);
            var hyperLnk = (Hyperlink)e.Inlines.ElementAtOrDefault(0);

            // remove navigateuribinding
            BindingOperations.ClearBinding(hyperLnk, Hyperlink.NavigateUriProperty);

            // set new binds
            _Command.ApplyValue(hyperLnk, Hyperlink.CommandProperty);
            _CommandParameter.ApplyValue(hyperLnk, Hyperlink.CommandParameterProperty);
            _IsEnabled.ApplyValue(hyperLnk, ContentElement.IsEnabledProperty);

            // sync stringformat
            ApplyStringFormat(hyperLnk);

            // Layout and tooltip settings are applied last, directly on the finished TextBlock and
            // its Hyperlink.
            SyncProperties(e);
            return e;
        }

        /// <summary>
        /// Applies the Stringformat to the underlying Text element of cell
        /// </summary>
        protected void ApplyStringFormat(Hyperlink hyperLnk)
        {
            // ContentBinding is checked after Binding, so when both carry a format,
            // ContentBinding's format wins. For example, Binding "{0:N2}" with ContentBinding
            // "{0:C}" gives "{0:C}". When neither has a format, the presenter keeps its current
            // one. The final assignment expects the Hyperlink's first inline to be an
            // InlineUIContainer that hosts a ContentPresenter.
            string stringFormat = null;

            // Hierarchy of StringFormat from Binding -> ContentBinding
            if (Binding != null && !string.IsNullOrEmpty(Binding.StringFormat))
            {
                stringFormat = Binding.StringFormat;
            }

            // set stf from contentbinding
            if (ContentBinding != null && !string.IsNullOrEmpty(ContentBinding.StringFormat))
            {
                stringFormat = ContentBinding.StringFormat;
            }

            // sync by directly setting contentstringformat to child of inlineui
            if (stringFormat != null)
            {
                ((ContentPresenter)((InlineUIContainer)hyperLnk.Inlines.ElementAtOrDefault(0)).Child).ContentStringFormat = stringFormat;
            }
        }

        protected void SyncProperties(TextBlock e)
        {
            // WPF 4.0 Bug!
            if (FontWeight.HasValue)
            {
                e.FontWeight = System.Windows.FontWeights.Bold;
            }

            // Alignments go on the TextBlock itself, which positions the link inside the cell.
            if (HorizontalAlignment.HasValue)
            {
                e.HorizontalAlignment = HorizontalAlignment.Value;
            }

            if (VerticalAlignment.HasValue)
            {
                e.VerticalAlignment = VerticalAlignment.Value;
            }

            // apply tooltip to hyperlink
            if (ToolTip != null)
            {
                ((Hyperlink)e.Inlines.ElementAtOrDefault(0)).ToolTip = ToolTip;
            }
        }

        #endregion
    }
}
