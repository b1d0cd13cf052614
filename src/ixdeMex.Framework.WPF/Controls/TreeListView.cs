/*
 * A tree view that carries a GridViewColumnCollection for its templates to lay out cells in
 * columns, and generates TreeListViewItem containers for its data. Those items generate the same
 * type for their children, so every level of the tree is built from it.
 */
#region Imports

using System.Windows;
using System.Windows.Controls;

#endregion

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// TreeListView - creates a TreeView control with columns
    /// </summary>

    public class TreeListView
        : TreeView
    {

        #region Fields

        /// <summary>
        /// Created on the first read of Columns and kept afterwards.
        /// </summary>
        private GridViewColumnCollection _Columns;

        #endregion

        #region I-structors

        public TreeListView() : base()
        {
        }

        static TreeListView()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TreeListView), new FrameworkPropertyMetadata(typeof(TreeListView)));
        }

        #endregion

        #region Public properties

        public GridViewColumnCollection Columns
        {
            get
            {
                // There is no setter, and the getter never returns null, so markup always fills
                // the same instance.
                if (_Columns == null)
                {
                    _Columns = new GridViewColumnCollection();
                }
                return _Columns;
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
            // Only TreeListViewItems are their own containers. Any other object, even a plain
            // TreeViewItem, is wrapped in a new TreeListViewItem.
            return (item is TreeListViewItem);
        }
        #endregion
    }
}
