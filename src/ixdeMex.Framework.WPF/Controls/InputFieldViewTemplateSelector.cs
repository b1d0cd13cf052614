using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Custom template selector to allow for ThemeAware styles.  You need to update your template to use this selector:
    /// <code><![CDATA[
    ///        <Style TargetType="{x:Type InputField:InputFieldView}">
    ///            <Style.Triggers>
    ///                <Trigger Property="TemplateSelector" Value="{x:Null}">
    ///                    <Setter Property="TemplateSelector">
    ///                        <Setter.Value>
    ///                            <InputField:InputFieldViewTemplateSelector/>
    ///                        </Setter.Value>
    ///                    </Setter>
    ///                </Trigger>
    ///            </Style.Triggers>
    ///        </Style>
    ///]]></code>
    /// </summary>
    public class InputFieldViewTemplateSelector : DataTemplateSelector
    {
        private DataTemplate _DoubleTemplate;

        public DataTemplate DoubleTemplate
        {
            get
            {
                return _DoubleTemplate;
            }
            set
            {
                _DoubleTemplate = value;
            }
        }

        private DataTemplate _IntegerTemplate;

        public DataTemplate IntegerTemplate
        {
            get
            {
                return _IntegerTemplate;
            }
            set
            {
                _IntegerTemplate = value;
            }
        }


        /// <summary>
        /// Returns DoubleTemplate for double fields and IntegerTemplate for int fields. Any other
        /// type, a null FieldType or an item that is not an InputField falls back to the base
        /// selector, which returns null. An unset template property also yields null.
        /// </summary>
        public override DataTemplate SelectTemplate(object item, DependencyObject container)
        {
            if (item is Framework.Core.MVVM.InputField inputField)
            {
                var type = inputField.FieldType;
                // The "is object" test guards against a null FieldType. The match is on the exact
                // type, so types such as double? or long do not select these templates.
                if (type is object && type == typeof(double))
                {
                    return DoubleTemplate;
                }
                else if (type is object && type == typeof(int))
                {
                    return IntegerTemplate;
                }
            }
            return base.SelectTemplate(item, container);
        }
    }
}
