/*
 * A tree item that reports its depth and, like TreeListView, wraps its child data in containers of
 * its own type. Depth comes from the chain of generating containers the first time it is read, and
 * is then cached.
 */
#region Imports

using System.Windows;
using System.Windows.Controls;

#endregion

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// TreeListViewItem - creates a TreeView item
    /// </summary>

    public class TreeListViewItem
        : TreeViewItem
    {

        #region Fields

        /// <summary>
        /// -1 marks "not yet computed"; 0 is the top level.
        /// </summary>
        private int _Level;

        #endregion

        #region I-structors

        public TreeListViewItem() : base()
        {
            _Level = -1;
        }

        static TreeListViewItem()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TreeListViewItem), new FrameworkPropertyMetadata(typeof(TreeListViewItem)));
        }

        #endregion

        #region Public properties

        public int Level
        {
            get
            {
                // Computed once per item and then returned from the cache. A later change of
                // parent does not recompute it.
                if (_Level == -1)
                {
                    // For a top-level item the generating control is the TreeListView itself; the
                    // cast gives null, so the level is 0. Child of a top-level item: 0 + 1 = 1;
                    // grandchild: 2. If it is read before the item is attached, it also gives null
                    // and caches 0.
                    TreeListViewItem itemsControl = ItemsControl.ItemsControlFromItemContainer(this) as TreeListViewItem;
                    // Checked arithmetic throws on overflow instead of wrapping.
                    _Level = (itemsControl == null) ? 0 : checked(itemsControl.Level + 1);
                }
                return _Level;
            }
        }
        #endregion

        #region Public methods

        protected override DependencyObject GetContainerForItemOverride()
        {
            return new TreeListViewItem();
        }

        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            // Same rule as TreeListView: other objects are wrapped in a new TreeListViewItem, so
            // nesting keeps this type.
            return (item is TreeListViewItem);
        }
        #endregion
    }
}
