/*
 * Defines a ListBox subtype with its own default style.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class NavBarFlyoutListBox : ListBox
    {
        static NavBarFlyoutListBox()
        {
            // Without this, WPF applies ListBox's theme style instead.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(NavBarFlyoutListBox), new FrameworkPropertyMetadata(typeof(NavBarFlyoutListBox)));
        }
    }
}
