/*
 * Provides a combo box column that shows a read-only TextBlockComboBox in display mode and a
 * ComboBox in edit mode, or the ComboBox in both when IsAlwaysInEditMode is set. Both controls get
 * the column's paths, items source and selection bindings from one shared routine, and the extra
 * ItemsSourceBinding lets the items come from a binding. By default a cell commit skips the base
 * class commit and reports success.
 */
using System.Windows;
using System.Windows.Controls;
using ixdeMex.Framework.WPF.Controls;
using ixdeMex.Framework.WPF.Helpers;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridComboBoxColumn : System.Windows.Controls.DataGridComboBoxColumn, IDataGridSourceColumn
    {
        private BindingBase _ItemsSourceBinding;
        private DataGrid _DataGridSourceOwner;
        private bool _IsAlwaysInEditMode;
        private bool _InnerControlValidationOnly;

        #region Constructors

        /// <summary>
        /// InnerControlValidationOnly starts as true, so CommitCellEdit skips the base commit
        /// unless a caller turns it off.
        /// </summary>
        public DataGridComboBoxColumn() : base()
        {
            InnerControlValidationOnly = true;
        }

        static DataGridComboBoxColumn()
        {
            ElementStyleProperty.OverrideMetadata(typeof(DataGridComboBoxColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridComboBoxColumnReadOnly")));
            EditingElementStyleProperty.OverrideMetadata(typeof(DataGridComboBoxColumn), new FrameworkPropertyMetadata(DataGridColumnStyles.GetStyle("DataGridComboBoxColumnEdit")));
        }

        #endregion Constructors

        #region Properties

        /// <summary>
        /// Optional binding for the items; the setter notifies only on a real change, and the
        /// binding reaches only controls generated afterwards.
        /// </summary>
        public BindingBase ItemsSourceBinding
        {
            get { return _ItemsSourceBinding; }
            set
            {
                if(_ItemsSourceBinding != value)
                {
                    _ItemsSourceBinding = value;
                    this.NotifyPropertyChanged(nameof(ItemsSourceBinding));
                }
            }
        }

        public DataGrid DataGridSourceOwner
        {
            get { return _DataGridSourceOwner; }
            set { _DataGridSourceOwner = value; }
        }

        public bool IsAlwaysInEditMode
        {
            get { return _IsAlwaysInEditMode; }
            set { _IsAlwaysInEditMode = value; }
        }

        public bool InnerControlValidationOnly
        {
            get { return _InnerControlValidationOnly; }
            set { _InnerControlValidationOnly = value; }
        }

        #endregion

        #region Methods

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            FrameworkElement element;

            // With IsAlwaysInEditMode the display element is the full editing ComboBox.
            if (IsAlwaysInEditMode)
            {
                element = GenerateEditingElement(cell, dataItem);
            }
            else
            {
                // TextBlockComboBox is passed to ApplyColumnProperties, so it is a ComboBox and
                // gets the same paths and bindings as the editor.
                var textBlockComboBox = new TextBlockComboBox();
                DataGridHelper.ApplyReadOnlyStyle(textBlockComboBox, ElementStyle);
                ApplyColumnProperties(textBlockComboBox);

                element = textBlockComboBox;
            }

            return element;
        }

        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            var comboBox = new ComboBox();
            DataGridHelper.ApplyEditStyle(comboBox, EditingElementStyle, null);
            ApplyColumnProperties(comboBox);

            return comboBox;
        }

        /// <summary>
        /// Copies SelectedValuePath, DisplayMemberPath and ItemsSource from the column to the
        /// control, then applies the bindings; ItemsSourceBinding comes after the ItemsSource copy,
        /// so it is the last value written to that property.
        /// </summary>
        private void ApplyColumnProperties(System.Windows.Controls.ComboBox cBox)
        {
            DataGridHelper.SyncColumnProperty(this, cBox, ComboBox.SelectedValuePathProperty, DataGridComboBoxColumn.SelectedValuePathProperty);
            DataGridHelper.SyncColumnProperty(this, cBox, ComboBox.DisplayMemberPathProperty, DataGridComboBoxColumn.DisplayMemberPathProperty);
            DataGridHelper.SyncColumnProperty(this, cBox, ComboBox.ItemsSourceProperty, DataGridComboBoxColumn.ItemsSourceProperty);
            BindingHelper.ApplyBinding(ItemsSourceBinding, cBox, ComboBox.ItemsSourceProperty);
            BindingHelper.ApplyBinding(SelectedItemBinding, cBox, ComboBox.SelectedItemProperty);
            BindingHelper.ApplyBinding(SelectedValueBinding, cBox, ComboBox.SelectedValueProperty);
            BindingHelper.ApplyBinding(TextBinding, cBox, ComboBox.TextProperty);
        }

        /// <summary>
        /// When InnerControlValidationOnly is true, the base commit is not called and true is
        /// returned, so the grid treats the edit as committed.
        /// </summary>
        protected override bool CommitCellEdit(FrameworkElement editingElement)
        {
            bool commited;

            if (InnerControlValidationOnly)
            {
                commited = true;
            }
            else
            {
                commited = base.CommitCellEdit(editingElement);
            }

            return commited;
        }

        #endregion Methods
    }
}
