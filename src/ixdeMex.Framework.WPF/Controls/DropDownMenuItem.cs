using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Represents the content (item) of the <see cref="DropDownMenu"/> control.
    /// </summary>
    public class DropDownMenuItem : Button
    {

        #region Constructors

        /// <summary>
        /// Instantiates a new <see cref="DropDownMenuItem"/> item.
        /// </summary>
        public DropDownMenuItem() : base()
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Points the default style key at this type so the theme style for DropDownMenuItem is
        /// used instead of the Button style; a click on it closes the owning DropDownMenu.
        /// </summary>
        static DropDownMenuItem() => DefaultStyleKeyProperty.OverrideMetadata(typeof(DropDownMenuItem), new FrameworkPropertyMetadata(typeof(DropDownMenuItem)));

        #endregion

    }
}
