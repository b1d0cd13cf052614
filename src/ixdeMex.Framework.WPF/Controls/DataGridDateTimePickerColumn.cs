/*
 * Makes a DataGrid column that shows its bound value as text and edits it with a DateTimePicker.
 * OnBindingChanged turns Format and CultureInfo into the binding's StringFormat for display.
 * GenerateEditingElement builds a picker bound to the same Binding and copies Format, TimeFormat
 * and EditingElementStyle onto it. PrepareCellForEdit then focuses the picker and returns its
 * value. All columns share one lazily built, sealed editing style, which the static constructor
 * sets as the EditingElementStyle default.
 */
using System.Globalization;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using ixdeMex.Framework.Core.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridDateTimePickerColumn : DataGridTextColumn
    {
        /// <summary>
        /// Built once by DefaultEditingElementStyle and shared by every instance of this column
        /// type.
        /// </summary>
        private static Style _defaultEditingElementStyle;
        private DateTimeFormat? _Format;
        private TimeFormat? _TimeFormat;
        private CultureInfo _CultureInfo;
        public DataGridDateTimePickerColumn()
        {
            CultureInfo = CultureInfo.CurrentCulture;
        }

        public static Style DefaultEditingElementStyle
        {
            get
            {
                // Built on first access; FindResource needs Application.Current and a
                // DateTimePicker style keyed by its type, and throws if either is missing.
                if (_defaultEditingElementStyle is null)
                {
                    Style style = new Style(typeof(DateTimePicker));
                    style.BasedOn = (Style)Application.Current.FindResource(typeof(DateTimePicker));
                    SetterBaseCollection setterBaseCollection = style.Setters;
                    setterBaseCollection.Add(new Setter(Control.HorizontalContentAlignmentProperty, HorizontalAlignment.Left));
                    setterBaseCollection.Add(new Setter(InputBase.TextAlignmentProperty, TextAlignment.Left));
                    // Sealing makes the style immutable, so the one instance can be shared by all
                    // columns.
                    style.Seal();

                    _defaultEditingElementStyle = style;
                }

                return _defaultEditingElementStyle;
            }
        }

        public DateTimeFormat? Format
        {
            get
            {
                return _Format;
            }

            set
            {
                _Format = value;
            }
        }

        public TimeFormat? TimeFormat
        {
            get
            {
                return _TimeFormat;
            }

            set
            {
                _TimeFormat = value;
            }
        }

        public CultureInfo CultureInfo
        {
            get
            {
                return _CultureInfo;
            }

            set
            {
                _CultureInfo = value;
            }
        }

        static DataGridDateTimePickerColumn()
        {
            // Runs when the type is first used, so the style lookup above happens at that moment
            // and needs the application resources loaded by then.
            EditingElementStyleProperty.OverrideMetadata(typeof(DataGridDateTimePickerColumn),
                new FrameworkPropertyMetadata(DefaultEditingElementStyle));
        }

        protected override void OnBindingChanged(BindingBase oldBinding, BindingBase newBinding)
        {
            if (newBinding is object)
            {
                var locFormat = Format;
                // StringFormat is only applied here, so Format must be set before Binding; setting
                // Format later leaves the display unformatted.
                if (locFormat != null)
                {
                    // A null CultureInfo falls back to the current culture.
                    var locCulture = CultureInfo ?? CultureInfo.CurrentCulture;
                    newBinding.StringFormat = FormatStrings.GetDateTimeFormatString(locCulture, Format.Value, null);
                }
            }

            base.OnBindingChanged(oldBinding, newBinding);
        }

        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            DateTimePicker locDateTimePicker = new DateTimePicker();
            if (Binding is object)
            {
                // Binding the picker's Value to the column's own binding makes edits write back
                // through the same path the text display reads.
                locDateTimePicker.SetBinding(DateTimePicker.ValueProperty, Binding);
            }
            else
            {
                BindingOperations.ClearBinding(locDateTimePicker, DateTimePicker.ValueProperty);
            }

            if (Format != null)
            {
                locDateTimePicker.Format = Format.Value;
            }

            if (TimeFormat != null)
            {
                locDateTimePicker.TimeFormat = TimeFormat.Value;
            }

            if (EditingElementStyle is object)
            {
                locDateTimePicker.Style = EditingElementStyle;
            }

            return locDateTimePicker;
        }

        protected override object PrepareCellForEdit(FrameworkElement editingElement, RoutedEventArgs editingEventArgs)
        {
            if (editingElement is DateTimePicker locDateTimePicker)
            {
                locDateTimePicker.Focus();
                // The grid keeps this returned value as the unedited value for cancelling the
                // edit.
                return locDateTimePicker.Value;
            }

            return null;
        }
    }
}
