/*
 * A ListBox whose item containers are TileViewGroupItem: an item that already is a
 * TileViewGroupItem serves as its own container, and any other item gets a new one. The static
 * constructor ties default style lookup to this type.
 */
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls {
    public class TileViewGroup : ListBox {
        public TileViewGroup() {
        }

        static TileViewGroup() {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(TileViewGroup),
                new FrameworkPropertyMetadata(typeof(TileViewGroup)));
        }

        protected override bool IsItemItsOwnContainerOverride(object item) {
            return item is TileViewGroupItem;
        }

        protected override DependencyObject GetContainerForItemOverride() {
            return new TileViewGroupItem();
        }
    }
}
