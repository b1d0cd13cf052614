using System.Windows;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// DataTemplate used to describe a type of object to be used with the <see cref="ContentSelector"/> as a Content or SelectedValue
    /// </summary>
    /// <remarks></remarks>
    public class ContentSelectorTemplate : DataTemplate
    {
        //==================================== FIELDS


        private object _Value;


        //==================================== PROPERTIES


        public object Value
        {
            // ContentSelector compares this with its SelectedValue using object.Equals. A boxed
            // int 1 does not equal a long 1.
            get
            {
                return _Value;
            }
            set
            {
                _Value = value;
            }
        }
    }
}
