/*
 * Extends the WPF check box column so each row's check box can be clicked without entering edit
 * mode, takes the column's alignment and an optional IsEnabled binding, and can drive an optional
 * select-all check box in the header. Toggling a row check box, loading the owner grid and
 * changing its items all recompute AllSelected by reading the rows' bound property through
 * reflection. Clicking the header writes one value into all rows the same way. The reflected
 * PropertyInfo is cached after the first lookup, and the cache is dropped whenever the column
 * binding changes. The header template is rebuilt whenever HasHeaderSelect or IsEnabledBinding
 * changes.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Markup;
using System.Windows.Data;
using ixdeMex.Framework.WPF.Commands;

namespace ixdeMex.Framework.WPF.Controls
{
    public partial class DataGridCheckBoxColumn : System.Windows.Controls.DataGridCheckBoxColumn, INotifyPropertyChanged, IDataGridColumnNotifications, IDataGridSourceColumn
    {
        /// <summary>
        /// Tells GetBindingProperty whether _BindingPropertyCache can be returned as it is;
        /// OnBindingChanged resets it to false so the next lookup walks the new binding path.
        /// </summary>
        private bool _BindingPropertyCacheValid;
        /// <summary>
        /// Backing field for DataGridSourceOwner; this class only stores it and hands it back.
        /// </summary>
        private DataGrid _DataGridSourceOwner;

        #region Dependency Properties

        /// <summary>
        /// Both alignments default to Center and are copied onto each generated cell check box and
        /// onto the header check box.
        /// </summary>
        public static readonly DependencyProperty HorizontalAlignmentProperty = DependencyProperty.Register(nameof(HorizontalAlignment), typeof(HorizontalAlignment), typeof(DataGridCheckBoxColumn), new FrameworkPropertyMetadata(HorizontalAlignment.Center));
        public static readonly DependencyProperty VerticalAlignmentProperty = DependencyProperty.Register(nameof(VerticalAlignment), typeof(VerticalAlignment), typeof(DataGridCheckBoxColumn), new FrameworkPropertyMetadata(VerticalAlignment.Center));
        /// <summary>
        /// Defaults to true, which makes display-mode check boxes hit-testable and focusable in
        /// UpdateCheckBox.
        /// </summary>
        public static readonly DependencyProperty IsAlwaysEditableProperty = DependencyProperty.Register(nameof(IsAlwaysEditable), typeof(bool), typeof(DataGridCheckBoxColumn), new FrameworkPropertyMetadata(true));

        #endregion Dependency Properties

        #region Properties

        public DataGrid DataGridSourceOwner
        {
            get { return _DataGridSourceOwner; }
            set { _DataGridSourceOwner = value; }
        }

        public HorizontalAlignment HorizontalAlignment
        {
            get { return (HorizontalAlignment)GetValue(HorizontalAlignmentProperty); }
            set { SetValue(HorizontalAlignmentProperty, value); }
        }

        public VerticalAlignment VerticalAlignment
        {
            get { return (VerticalAlignment)GetValue(VerticalAlignmentProperty); }
            set { SetValue(VerticalAlignmentProperty, value); }
        }

        public bool IsAlwaysEditable
        {
            get { return (bool)GetValue(IsAlwaysEditableProperty); }
            set { SetValue(IsAlwaysEditableProperty, value); }
        }

        private BindingBase _IsEnabledBinding;

        /// <summary>
        /// Optional binding for IsEnabled, set on every cell check box generated afterwards and on
        /// the header check box; changing it rebuilds the header template so the header picks up
        /// the new binding.
        /// </summary>
        public BindingBase IsEnabledBinding
        {
            get { return _IsEnabledBinding; }
            set
            {
                if (_IsEnabledBinding != value)
                {
                    _IsEnabledBinding = value;
                    this.NotifyPropertyChanged(nameof(IsEnabledBinding));

                    UpdateHeaderSelectTemplate();
                }
            }
        }

        private bool _HasHeaderSelect;
        /// <summary>
        /// Turns the select-all header on or off; the setter acts only on a real change, rebuilding
        /// or clearing HeaderTemplate, and only cell check boxes generated while it is true are
        /// wired to ItemCheckedChanged.
        /// </summary>
        public bool HasHeaderSelect
        {
            get
            {
                return _HasHeaderSelect;
            }
            set
            {
                if (_HasHeaderSelect != value)
                {
                    _HasHeaderSelect = value;
                    this.NotifyPropertyChanged(nameof(HasHeaderSelect));

                    UpdateHeaderSelectTemplate();
                }
            }
        }

        public const string AllSelectedPropertyName = nameof(AllSelected);
        private bool? _AllSelected;
        /// <summary>
        /// Summary of the rows: true or false when all the rows read agree, null when they differ.
        /// The setter raises PropertyChanged on every assignment, even when the value is unchanged,
        /// and the header check box's IsChecked is two-way bound to it.
        /// </summary>
        public bool? AllSelected
        {
            get { return _AllSelected; }
            set
            {
                _AllSelected = value;
                RaiseLocalPropertyChanged(AllSelectedPropertyName);
            }
        }

        #endregion Properties

        #region Constructors

        public DataGridCheckBoxColumn()
        {
            // The header template binds its Command to the value of this field when the template
            // is built, so the command must exist before UpdateHeaderSelectTemplate runs.
            _AllCommand = new DelegateCommand<CheckBox>(AllCheckedChanged);
        }

        /// <summary>
        /// Runs once per type and makes one shared style the default for both display and editing
        /// check boxes of this column type.
        /// </summary>
        static DataGridCheckBoxColumn()
        {
            var style = DataGridColumnStyles.GetStyle("DataGridCheckBoxColumnEdit");

            ElementStyleProperty.OverrideMetadata(typeof(DataGridCheckBoxColumn), new FrameworkPropertyMetadata(style));
            EditingElementStyleProperty.OverrideMetadata(typeof(DataGridCheckBoxColumn), new FrameworkPropertyMetadata(style));
        }

        #endregion Constructors

        #region Overridden Methods

        /// <summary>
        /// Both generation paths let the base class build the check box, then apply the column's
        /// alignment, enabling and header wiring to it.
        /// </summary>
        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            FrameworkElement el = base.GenerateElement(cell, dataItem);
            UpdateCheckBox(el, false, dataItem);

            return el;
        }

        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            FrameworkElement el = base.GenerateEditingElement(cell, dataItem);
            UpdateCheckBox(el, true, dataItem);

            return el;
        }

        /// <summary>
        /// Adjusts a check box produced by the base class; the cast to CheckBox relies on the base
        /// column generating a CheckBox element.
        /// </summary>
        private void UpdateCheckBox(FrameworkElement el, bool isEditing, object dataItem)
        {
            el.HorizontalAlignment = HorizontalAlignment;
            el.VerticalAlignment = VerticalAlignment;

            if (IsEnabledBinding != null)
            {
                el.SetBinding(UIElement.IsEnabledProperty, IsEnabledBinding);
            }

            // Only display-mode elements are changed here: with IsAlwaysEditable they accept
            // clicks and keyboard focus, so the display element itself can be toggled.
            if (!isEditing && IsAlwaysEditable)
            {
                el.IsHitTestVisible = true;
                el.Focusable = true;
            }

            var chkBox = (CheckBox)el;
            // After this wiring, every toggle of the row check box recomputes AllSelected, so the
            // header follows the rows.
            if (HasHeaderSelect)
            {
                chkBox.Checked += ItemCheckedChanged;
                chkBox.Unchecked += ItemCheckedChanged;
            }
        }

        /// <summary>
        /// Forces a new Binding to TwoWay with PropertyChanged updates, so each click is written to
        /// the source at once rather than on cell commit; this happens before the base call so the
        /// base receives the adjusted binding.
        /// </summary>
        protected override void OnBindingChanged(BindingBase oldBinding, BindingBase newBinding)
        {
            var binding = newBinding as Binding;

            if (binding != null)
            {
                binding.Mode = BindingMode.TwoWay;
                binding.UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged;
            }

            base.OnBindingChanged(oldBinding, newBinding);

            // The binding path may have changed, so the cached PropertyInfo can no longer be
            // trusted and must be looked up again.
            _BindingPropertyCacheValid = false;
        }

        #endregion Overridden Methods

        #region Protected Methods

        /// <summary>
        /// Builds the header as a CheckBox whose IsChecked is two-way bound to AllSelected and
        /// whose command receives the check box itself as its parameter, so AllCheckedChanged can
        /// read the new state.
        /// </summary>
        protected void UpdateHeaderSelectTemplate()
        {
            if (HasHeaderSelect)
            {
                var template = new DataTemplate();
                
                var factory = new FrameworkElementFactory(typeof(CheckBox));
                factory.SetBinding(ButtonBase.CommandProperty, new Binding() { Source = _AllCommand });
                factory.SetBinding(ButtonBase.CommandParameterProperty, new Binding() { RelativeSource = new RelativeSource(RelativeSourceMode.Self) });
                factory.SetBinding(ToggleButton.IsCheckedProperty, new Binding(AllSelectedPropertyName) { Source = this, Mode = BindingMode.TwoWay });
                factory.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment);
                factory.SetValue(FrameworkElement.VerticalAlignmentProperty, VerticalAlignment);
                factory.SetValue(FrameworkElement.MarginProperty, new Thickness(0, 0, 1, 0));

                if (IsEnabledBinding != null)
                {
                    factory.SetBinding(UIElement.IsEnabledProperty, IsEnabledBinding);
                }

                template.VisualTree = factory;

                HeaderTemplate = template;
            }
            else
            {
                HeaderTemplate = null;
            }
        }

        /// <summary>
        /// Runs from the header check box command; a null IsChecked or a column without an owner
        /// grid leaves the rows untouched.
        /// </summary>
        private void AllCheckedChanged(CheckBox chkBox)
        {
            var dGrid = DataGridOwner;

            if (dGrid != null && chkBox.IsChecked.HasValue)
            {
                SetAllItems(dGrid, chkBox.IsChecked);
            }
        }

        private void ItemCheckedChanged(CheckBox chkBox)
        {
            AllSelected = AllSelectedState();
        }

        /// <summary>
        /// Takes the first row's bound value and compares each later row with it, stopping at the
        /// first mismatch. Example: values true, true, false give true after two rows, then null at
        /// the third; values false, false give false. With no readable property the result stays
        /// null. DataGridOwner must be set, because dGrid is used without a null check.
        /// </summary>
        private bool? AllSelectedState()
        {
            System.Windows.Controls.DataGrid dGrid = DataGridOwner;
            bool? allSelected = default;

            for (int i = 0; i <= dGrid.Items.Count - 1; i++)
            {
                object item = dGrid.Items[i];
                // The new-row placeholder has no bound property, so it is skipped.
                if (item == CollectionView.NewItemPlaceholder)
                {
                    continue;
                }
                PropertyInfo bindingProperty = GetBindingProperty(item);

                if (bindingProperty != null)
                {
                    if (i == 0)
                    {
                        // Conversions.ToBoolean turns the reflected object value into a bool so it
                        // can be compared.
                        allSelected = Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(bindingProperty.GetValue(item, null));
                    }
                    else if (allSelected != Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(bindingProperty.GetValue(item, null)))
                    {
                        allSelected = default;
                        break;
                    }
                }
            }

            return allSelected;
        }

        /// <summary>
        /// Writes the same value into every data row through the reflected property and skips the
        /// new-row placeholder.
        /// </summary>
        private void SetAllItems(System.Windows.Controls.DataGrid dGrid, bool? selected)
        {
            foreach (object item in dGrid.Items)
            {
                if (item == CollectionView.NewItemPlaceholder)
                {
                    continue;
                }
                var bindingProperty = GetBindingProperty(item);

                if (bindingProperty != null)
                {
                    bindingProperty.SetValue(item, selected, null);
                }
            }
        }

        private PropertyInfo _BindingPropertyCache;
        /// <summary>
        /// Resolves the binding path by reflection: the path is split on dots, each intermediate
        /// segment is read from the current object, and the PropertyInfo of the last segment is
        /// returned. For the path "IsActive" the loop runs once and returns the item type's
        /// IsActive property. Once found, the result is cached and returned for every later item
        /// until OnBindingChanged, so all rows are treated as one type. A binding that isn't a
        /// Binding, or has no path, yields null, and that result is not cached.
        /// </summary>
        protected PropertyInfo GetBindingProperty(object item)
        {
            if (_BindingPropertyCacheValid)
            {
                return _BindingPropertyCache;
            }
            else
            {
                var binding = Binding as Binding;

                if (binding?.Path == null)
                {
                    return null;
                }

                var propertyPath = binding.Path.Path.Split('.');
                var obj = item;
                PropertyInfo property = null;

                for (int i = 0; i <= propertyPath.Count() - 1; i++)
                {
                    var propertyName = propertyPath[i];
                    _BindingPropertyCache = obj.GetType().GetProperty(propertyName, BindingFlags.Instance | BindingFlags.Public);

                    if (i != propertyPath.Count() - 1)
                    {
                        obj = _BindingPropertyCache.GetValue(obj, null);
                    }
                }

                _BindingPropertyCacheValid = true;

                return _BindingPropertyCache;
            }
        }

        #endregion Protected Methods

        #region INotifyPropertyChanged

        /// <summary>
        /// Backing delegate for the explicit PropertyChanged accessors, which combine and remove
        /// handlers by hand.
        /// </summary>
        private PropertyChangedEventHandler PropertyChangedEvent;
        public event PropertyChangedEventHandler PropertyChanged
        {
            add { PropertyChangedEvent = (PropertyChangedEventHandler)Delegate.Combine(PropertyChangedEvent, value); }
            remove { PropertyChangedEvent = (PropertyChangedEventHandler)Delegate.Remove(PropertyChangedEvent, value); }
        }

        /// <summary>
        /// Raises PropertyChanged with this column as the sender.
        /// </summary>
        protected void RaiseLocalPropertyChanged(string propertyName)
        {
            PropertyChangedEvent?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }

        #endregion INotifyPropertyChanged

        #region IDataGridColumnNotifications

        /// <summary>
        /// Set once the owner grid has loaded; item changes before that, or after unload, don't
        /// recompute AllSelected.
        /// </summary>
        private bool _Loaded = false;
        public void DataGridOwnerItemsChanged(DataGrid dGrid, NotifyCollectionChangedEventArgs e)
        {
            if (_Loaded)
            {
                AllSelected = AllSelectedState();
            }
        }

        /// <summary>
        /// Computes the initial header state before marking the column as loaded.
        /// </summary>
        public void DataGridOwnerLoaded(DataGrid dGrid, RoutedEventArgs e)
        {
            AllSelected = AllSelectedState();
            _Loaded = true;
        }

        public void DataGridOwnerUnloaded(DataGrid dGrid, RoutedEventArgs e)
        {
            _Loaded = false;
        }

        #endregion

        #region Event Handlers

        /// <summary>
        /// Handler attached to row check boxes; it ignores the sender because the state is
        /// recomputed from the rows.
        /// </summary>
        private void ItemCheckedChanged(object sender, RoutedEventArgs e)
        {
            AllSelected = AllSelectedState();
        }

        #endregion Event Handlers
    }
}
