/*
 * Adds a ListBoxItem subclass whose look comes from a theme style keyed to its own type.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TileViewGroupItem : ListBoxItem
    {
        static TileViewGroupItem()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TileViewGroupItem), new FrameworkPropertyMetadata(typeof(TileViewGroupItem)));
        }
    }
}
