/*
 * Text column whose cells show a TextBlock when read and a TextBox when edited, or the TextBox at
 * all times when IsAlwaysInEditMode is on. The display path takes the base TextBlock, binds its
 * format to this column's FormatString, adds the tooltip and copies the nullable layout settings.
 * The editing path builds a fresh TextBox, applies the edit style and the value, enabled, tooltip
 * and watermark bindings, then copies the font and foreground settings. InnerControlValidationOnly
 * decides whether CommitCellEdit runs the base commit at all.
 */
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Documents;
using System.Windows.Interactivity;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridTextColumn : System.Windows.Controls.DataGridTextColumn, IDataGridSourceColumn, IDataGridFilterableColumn
    {


        #region "Members"

        // Source DataGrid Owner, defined by InitializeDataGridSourceColumn
        private DataGrid _DataGridSourceOwner; // As DataGrid

        /*
        In order to properly bind to backing viewmodel methodologies, which
        for example can handle property setters, we cannot bind to TextBlock.Text
        or DataGridCell.Content. Because of this we apply
        and add properties similar to the original proerties that use coercion, but are
        one time setters.
         */

        private HorizontalAlignment? _HorizontalAlignment;

        private VerticalAlignment? _VerticalAlignment;

        /// <summary>
        /// Like the alignments, null means keep what the read-only style gives. SyncProperties
        /// copies any value that is set onto the TextBlock once for each generated cell.
        /// </summary>
        private TextWrapping? _TextWrapping;

        private TextTrimming? _TextTrimming;

        private TextAlignment? _TextAlignment;


        /// <summary>
        /// Applied only in GenerateEditingElement, so it affects display cells only when
        /// IsAlwaysInEditMode routes them through that method.
        /// </summary>
        private BindingBase _IsEnabledBinding;

        // Behavior
        private bool _IsAlwaysInEditMode;
        /// <summary>
        /// Set to true in the constructor; while it is true, CommitCellEdit reports success without
        /// running the base commit.
        /// </summary>
        private bool _InnerControlValidationOnly;

        // Filtering
        private bool _CanFilter;

        #endregion

        public DataGridTextColumn() : base()
        {
            InnerControlValidationOnly = true; // Set default
            CanFilter = true; // Set default
        }

        #region "Properties"

        /// <summary>
        /// References to the DataGrid this column instance is bound to.
        /// </summary>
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

        public TextWrapping? TextWrapping
        {
            get
            {
                return _TextWrapping;
            }

            set
            {
                _TextWrapping = value;
            }
        }

        public TextTrimming? TextTrimming
        {
            get
            {
                return _TextTrimming;
            }

            set
            {
                _TextTrimming = value;
            }
        }

        public TextAlignment? TextAlignment
        {
            get
            {
                return _TextAlignment;
            }

            set
            {
                _TextAlignment = value;
            }
        }


        public BindingBase IsEnabledBinding
        {
            get
            {
                return _IsEnabledBinding;
            }

            set
            {
                _IsEnabledBinding = value;
            }
        }

        /// <summary>
        /// Read only in GenerateElement, each time a display element is generated.
        /// </summary>
        public bool IsAlwaysInEditMode
        {
            get
            {
                return _IsAlwaysInEditMode;
            }

            set
            {
                _IsAlwaysInEditMode = value;
            }
        }

        public bool InnerControlValidationOnly
        {
            get
            {
                return _InnerControlValidationOnly;
            }

            set
            {
                _InnerControlValidationOnly = value;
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
        #endregion

        #region "DP'S"

        // FormatString
        public static readonly DependencyProperty FormatStringProperty = DependencyProperty.Register("FormatString", typeof(string), typeof(DataGridTextColumn), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnFormatStringChanged)));

        public string FormatString
        {
            get
            {
                return Conversions.ToString(GetValue(FormatStringProperty));
            }

            set
            {
                SetValue(FormatStringProperty, value);
            }
        }

        private static void OnFormatStringChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
        }

        // ToolTipBinding
        private BindingBase _ToolTipBinding;
        public BindingBase ToolTipBinding
        {
            get
            {
                return _ToolTipBinding;
            }

            set
            {
                // Reassigning the same binding instance raises no notification.
                if (!ReferenceEquals(_ToolTipBinding, value))
                {
                    _ToolTipBinding = value;
                    NotifyPropertyChanged("ToolTipBinding");
                }
            }
        }


        // WatermarkBinding
        private BindingBase _WatermarkBinding;

        public BindingBase WatermarkBinding
        {
            get
            {
                return _WatermarkBinding;
            }

            set
            {
                if (!ReferenceEquals(_WatermarkBinding, value))
                {
                    _WatermarkBinding = value;
                    NotifyPropertyChanged("WatermarkBinding");
                }
            }
        }

        #endregion
        static DataGridTextColumn()
        {
            // Prepare default text column style
            ElementStyleProperty.OverrideMetadata(typeof(DataGridTextColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridTextColumnReadOnly")));
            // Display and editing elements get separate default styles. The editing style reaches
            // the TextBox through DataGridHelper.ApplyEditStyle, because GenerateEditingElement
            // builds its own TextBox instead of using the base editor.
            EditingElementStyleProperty.OverrideMetadata(typeof(DataGridTextColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridTextColumnEdit")));
        }


        protected override FrameworkElement GenerateElement(System.Windows.Controls.DataGridCell cell, object dataItem)
        {
            FrameworkElement element;

            // In always-edit mode the display slot gets the same TextBox the editing path builds,
            // so the base TextBlock, the FormatString binding and SyncProperties are all skipped.
            if (IsAlwaysInEditMode)
            {

                // Replace content with editing element
                element = GenerateEditingElement(cell, dataItem);
            }
            else
            {
                // basic text type
                var textblock = (TextBlock)(base.GenerateElement(cell, dataItem));
                // The binding uses this column as its Source, so later FormatString changes also
                // reach existing TextBlocks, unlike the one-time layout copies made by
                // SyncProperties.
                var stringFormatBinding = new System.Windows.Data.Binding("FormatString") { Source = this };
                ixdeMex.Framework.WPF.Helpers.BindingHelper.ApplyBinding(stringFormatBinding, textblock, ixdeMex.Framework.WPF.Interactivity.StringFormatBehavior.FormatProperty);

                // Configure Tooltip/Watermark
                ixdeMex.Framework.WPF.Helpers.BindingHelper.ApplyToolTipBinding(ToolTipBinding, textblock);

                // Configure style
                SyncProperties(textblock);

                element = textblock;
            }
            return element;

        }

        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            // A new TextBox is built rather than taking the base editing element, so the column's
            // Binding, edit style and other settings all have to be applied by hand below.
            var textBox = new TextBox();

            // Note: Existing binding from column has been kept, since editing component directly binds
            // to the source, not accounting and changes that might need to be applied in terms of formatting.
            // Use of Stringformat can only be applied for reading.

            // Apply Edit Style property to edit template
            DataGridHelper.ApplyEditStyle(textBox, EditingElementStyle, null);

            // Apply Content Binding, backwards compatible to 4.0
            ixdeMex.Framework.WPF.Helpers.BindingHelper.ApplyBinding(Binding, textBox, TextBox.TextProperty);

            // Apply IsEnabledBinding to Content
            ixdeMex.Framework.WPF.Helpers.BindingHelper.ApplyBinding(IsEnabledBinding, textBox, TextBox.IsEnabledProperty);

            // Configure Tooltip/Watermark
            ixdeMex.Framework.WPF.Helpers.BindingHelper.ApplyToolTipBinding(ToolTipBinding, textBox);
            // The watermark is applied only here, so read-only TextBlocks never get one.
            ixdeMex.Framework.WPF.Helpers.BindingHelper.ApplyBinding(WatermarkBinding, textBox, TextBox.WatermarkProperty);

            // Synchronize properties
            SyncEditProperties(textBox);

            // Return our generated Content
            return textBox;
        }

        /// <summary>
        /// Copies the column's font family, size, style and weight and its foreground onto the
        /// editor through DataGridHelper. Alignment, wrapping, trimming and text alignment are not
        /// carried over to the TextBox.
        /// </summary>
        private void SyncEditProperties(FrameworkElement el)
        {
            // General
            DataGridHelper.SyncColumnProperty(this, el, TextElement.FontFamilyProperty, FontFamilyProperty);
            DataGridHelper.SyncColumnProperty(this, el, TextElement.FontSizeProperty, FontSizeProperty);
            DataGridHelper.SyncColumnProperty(this, el, TextElement.FontStyleProperty, FontStyleProperty);
            DataGridHelper.SyncColumnProperty(this, el, TextElement.FontWeightProperty, FontWeightProperty);
            DataGridHelper.SyncColumnProperty(this, el, TextElement.ForegroundProperty, ForegroundProperty);
        }

        protected virtual void SyncProperties(FrameworkElement e)
        {
            // The cast throws InvalidCastException for anything but a TextBlock; GenerateElement
            // passes only the base TextBlock.
            var tb = (TextBlock)(e);
            if (HorizontalAlignment.HasValue)
            {
                tb.HorizontalAlignment = HorizontalAlignment.Value;
            }
            if (VerticalAlignment.HasValue)
            {
                tb.VerticalAlignment = VerticalAlignment.Value;
            }
            if (TextWrapping.HasValue)
            {
                tb.TextWrapping = TextWrapping.Value;
            }
            if (TextTrimming.HasValue)
            {
                tb.TextTrimming = TextTrimming.Value;
            }
            if (TextAlignment.HasValue)
            {
                tb.TextAlignment = TextAlignment.Value;
            }
        }


        /// <summary>
        /// When InnerControlValidationOnly is true, which is the default, the base commit is
        /// skipped and true is returned, so the grid treats every commit from this column as
        /// successful. Setting it to false lets the base DataGridTextColumn commit run, and that
        /// commit's result can end the edit as failed.
        /// </summary>
        protected override bool CommitCellEdit(System.Windows.FrameworkElement editingElement)
        {
            bool returnValue;

            if (InnerControlValidationOnly)
            {
                returnValue = true;
            }
            else
            {
                returnValue = base.CommitCellEdit(editingElement);
            }
            return returnValue;
        }
    }
}
