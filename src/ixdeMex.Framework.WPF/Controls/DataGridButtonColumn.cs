/*
 * Supplies a DataGrid column whose cells hold a button fed by the row data. The button's content
 * comes from the column's own binding, while its enabled state, command and command parameter come
 * from three separate per-column bindings. Every instance starts with one shared default style,
 * built as XAML-shaped XML and parsed the first time it is needed. Display and editing cells both
 * go through GenerateButton, which reuses a Button already in the cell or creates a new one, then
 * applies the bindings, the style and an optional font weight.
 */
using ixdeMex.Framework.WPF.Controls.Helpers;
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Data;
using System.Windows.Media;
using System.Xml.Linq;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridButtonColumn : DataGridBoundColumn, IDataGridFilterableColumn
    {
        /// <summary>
        /// Null until the DefaultElementStyle getter first runs; after that it holds the one parsed
        /// Style that every column instance is given.
        /// </summary>
        private static Style _DefaultElementStyle;
        private static Style DefaultElementStyle
        {
            get
            {
                if (_DefaultElementStyle == null)
                {
                    // The markup describes a transparent, hand-cursor button with accent-coloured
                    // text. Its template is a DockPanel with a 16x16 Path icon docked left, a
                    // 10-unit gap, then the content. The icon collapses when IconData is null.
                    // Mouse-over switches the foreground brush, and the disabled state uses
                    // another brush at 0.75 opacity.
                    var elementXML =
                        new XElement("Style",
                            new XAttribute("TargetType", "{x:Type controls:Button}"),
                            new XElement("Setter",
                                new XAttribute("Property", "Cursor"),
                                new XAttribute("Value", "Hand")),
                            new XElement("Setter",
                                new XAttribute("Property", "Background"),
                                new XAttribute("Value", "Transparent")),
                            new XElement("Setter",
                                new XAttribute("Property", "Foreground"),
                                new XAttribute("Value", "{x:Static styles:Brushes.AccentBrush}")),
                            new XElement("Setter",
                                new XAttribute("Property", "MinWidth"),
                                new XAttribute("Value", "0")),
                            new XElement("Setter",
                                new XAttribute("Property", "IconWidth"),
                                new XAttribute("Value", "16")),
                            new XElement("Setter",
                                new XAttribute("Property", "IconHeight"),
                                new XAttribute("Value", "16")),
                            new XElement("Setter",
                                new XAttribute("Property", "IconFill"),
                                new XAttribute("Value", "{x:Static styles:Brushes.AccentBrush}")),
                            new XElement("Setter",
                                new XAttribute("Property", "VerticalContentAlignment"),
                                new XAttribute("Value", "Center")),
                            new XElement("Setter",
                                new XAttribute("Property", "HorizontalAlignment"),
                                new XAttribute("Value", "Left")),
                            new XElement("Setter",
                                new XAttribute("Property", "Template"),
                                new XElement("Setter.Value",
                                    new XElement("ControlTemplate",
                                        new XAttribute("TargetType", "{x:Type controls:Button}"),
                                        new XElement("DockPanel",
                                            new XAttribute("Background", "{TemplateBinding Background}"),
                                            new XElement("Path",
                                                new XAttribute("Name", "icon"),
                                                new XAttribute("DockPanel.Dock", "Left"),
                                                new XAttribute("Data", "{TemplateBinding IconData}"),
                                                new XAttribute("Fill", "{TemplateBinding IconFill}"),
                                                new XAttribute("Width", "{TemplateBinding IconWidth}"),
                                                new XAttribute("Height", "{TemplateBinding IconHeight}"),
                                                new XAttribute("Stretch", "Uniform"),
                                                new XAttribute("Margin", "0,0,10,0"),
                                                new XAttribute("VerticalAlignment", "Center")),
                                            new XElement("ContentPresenter",
                                                new XAttribute("Content", "{TemplateBinding Content}"),
                                                new XAttribute("ContentTemplate", "{TemplateBinding ContentTemplate}"),
                                                new XAttribute("ContentTemplateSelector", "{TemplateBinding ContentTemplateSelector}"),
                                                new XAttribute("ContentStringFormat", "{TemplateBinding ContentStringFormat}"),
                                                new XAttribute("VerticalAlignment", "{TemplateBinding VerticalContentAlignment}"))),
                                        new XElement("ControlTemplate.Triggers",
                                            new XElement("Trigger",
                                                new XAttribute("Property", "IconData"),
                                                new XAttribute("Value", "{x:Null}"),
                                                new XElement("Setter",
                                                    new XAttribute("TargetName", "icon"),
                                                    new XAttribute("Property", "Visibility"),
                                                    new XAttribute("Value", "Collapsed"))))))),
                            new XElement("Style.Triggers",
                                new XElement("Trigger",
                                    new XAttribute("Property", "IsMouseOver"),
                                    new XAttribute("Value", "True"),
                                    new XElement("Setter",
                                        new XAttribute("Property", "Foreground"),
                                        new XAttribute("Value", "{x:Static styles:Brushes.LinkOverBrush}"))),
                                new XElement("Trigger",
                                    new XAttribute("Property", "IsEnabled"),
                                    new XAttribute("Value", "False"),
                                    new XElement("Setter",
                                        new XAttribute("Property", "Foreground"),
                                        new XAttribute("Value", "{x:Static styles:Brushes.OffBlackBrush}")),
                                    new XElement("Setter",
                                        new XAttribute("Property", "Opacity"),
                                        new XAttribute("Value", "0.75")))));

                    // Parsing happens only on this first access; later calls skip the whole XML
                    // build and return the cached instance.
                    _DefaultElementStyle = XamlHelper.Parse<Style>(elementXML);
                }

                return _DefaultElementStyle;
            }
        }

        /// <summary>
        /// Backing field for CanFilter, the member required by IDataGridFilterableColumn; nothing
        /// in this class reads it.
        /// </summary>
        private bool _CanFilter;
        /// <summary>
        /// Each of these three wrappers holds an optional binding for one button property, and
        /// GenerateButton pushes it onto that property with ApplyValue. They are protected so
        /// subclasses can apply them to their own elements.
        /// </summary>
        protected DataGridColumnBinding _IsEnabled;
        protected DataGridColumnBinding _Command;
        protected DataGridColumnBinding _CommandParameter;

        /// <summary>
        /// Null means the column leaves the button's font weight alone, so the style or inherited
        /// value applies.
        /// </summary>
        private FontWeight? _FontWeight;

        /// <summary>
        /// Filtering defaults to on. Each binding wrapper is given this column as its owner.
        /// Assigning ElementStyle after construction replaces the shared default for this column
        /// only.
        /// </summary>
        public DataGridButtonColumn()
        {
            CanFilter = true;
            _IsEnabled = new DataGridColumnBinding(this);
            _Command = new DataGridColumnBinding(this);
            _CommandParameter = new DataGridColumnBinding(this);

            ElementStyle = DefaultElementStyle;
        }

        public bool CanFilter
        {
            get { return _CanFilter; }
            set { _CanFilter = value; }
        }

        /// <summary>
        /// Takes a binding rather than a bool so each row can differ. For example, a Binding on a
        /// boolean property of the row item enables or disables each button separately.
        /// </summary>
        public BindingBase IsEnabled
        {
            get => _IsEnabled.Value;
            set => _IsEnabled.Value = value;
        }

        public BindingBase Command
        {
            get => _Command.Value;
            set => _Command.Value = value;
        }

        public BindingBase CommandParameter
        {
            get => _CommandParameter.Value;
            set => _CommandParameter.Value = value;
        }

        /// <summary>
        /// Plain property with no change notification, so a new value only reaches buttons that are
        /// generated afterwards.
        /// </summary>
        public FontWeight? FontWeight
        {
            get => _FontWeight;
            set => _FontWeight = value;
        }


        /// <summary>
        /// Editing and display cells build the same button; the only difference is the isEditing
        /// flag passed on to ApplyStyle. GetObjectValue returns a boxed copy for boxed value types
        /// and the same reference otherwise.
        /// </summary>
        protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
        {
            return GenerateButton(cell, RuntimeHelpers.GetObjectValue(dataItem), true);
        }

        protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
        {
            return GenerateButton(cell, RuntimeHelpers.GetObjectValue(dataItem), false);
        }

        /// <summary>
        /// dataItem is not read here. The bindings resolve against the button's DataContext, which
        /// a DataGrid cell takes from its row item.
        /// </summary>
        protected virtual FrameworkElement GenerateButton(DataGridCell cell, object dataItem, bool isEditing)
        {
            // Reusing an existing Button keeps the same control when a cell is regenerated. Any
            // other content, or null, leads to a fresh Button.
            var btn = cell.Content as Button;
            if (btn == null)
            {
                btn = new Button();
            }
            // The column's main Binding feeds Content, so the bound value becomes the button's
            // text or inner content.
            ApplyBinding(btn, ContentControl.ContentProperty);
            // The isEditing flag lets ApplyStyle choose between display and editing styling for
            // the same button.
            ApplyStyle(btn, isEditing);
            _IsEnabled.ApplyValue(btn, UIElement.IsEnabledProperty);
            _Command.ApplyValue(btn, ButtonBase.CommandProperty);
            _CommandParameter.ApplyValue(btn, ButtonBase.CommandParameterProperty);
            // Set only when a weight was given. A reused button whose column later has FontWeight
            // cleared keeps the weight it had before.
            if (FontWeight.HasValue) btn.FontWeight = FontWeight.Value;
            return btn;
        }
    }
}
