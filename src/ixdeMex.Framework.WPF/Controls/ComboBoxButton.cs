/*
 * A button that, once its click is handled, runs the ComboBox.CloseDropDown command when its
 * ClosesDropDown dependency property is true and the command reports it can execute.
 */
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;


namespace ixdeMex.Framework.WPF.Controls
{
    public class ComboBoxButton : Button
    {
        //==================================== DEPENDENCY PROPERTIES


        //---------- Closes Dropdown

        public static DependencyProperty ClosesDropDownProperty = DependencyProperty.Register("ClosesDropDown", typeof(bool), typeof(ComboBoxButton));


        //==================================== PROPERTIES


        public bool ClosesDropDown
        {
            get
            {
                // The property is registered without metadata, so an unset value reads as false.
                return Conversions.ToBoolean(GetValue(ClosesDropDownProperty));
            }
            set
            {
                SetValue(ClosesDropDownProperty, value);
            }
        }


        //==================================== EVENTS


        protected override void OnClick()
        {
            // Base handling runs first so Click handlers and any Command fire before the dropdown
            // is asked to close.
            base.OnClick();
            // Attempt to close the dropdown
            if (ClosesDropDown && ComboBox.CloseDropDown.CanExecute(null))
            {
                ComboBox.CloseDropDown.Execute(null);
            }
        }


        //==================================== CONSTRUCTORS


        public ComboBoxButton() : base()
        {
        }

        /// <summary>
        /// Points the default style key at this type so its own theme style applies instead of
        /// Button's.
        /// </summary>
        static ComboBoxButton()
        {
            // Set default style
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ComboBoxButton), new FrameworkPropertyMetadata(typeof(ComboBoxButton)));
        }
    }
}
