/*
 * Defines a Button subtype with its own default style.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class NavBarFlyoutCloseButton : Button
    {
        static NavBarFlyoutCloseButton()
        {
            // Without this, WPF applies Button's theme style instead.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(NavBarFlyoutCloseButton), new FrameworkPropertyMetadata(typeof(NavBarFlyoutCloseButton)));
        }
    }
}
