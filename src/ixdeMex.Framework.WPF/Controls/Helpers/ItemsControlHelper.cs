/*
 * Sets up sorting, grouping and filtering on an ItemsControl's item view and turns drag positions
 * into item indexes and scroll steps. InitDefaultSort parses a sort string into SortDescriptions;
 * when a DataGrid bound column matches a key, it swaps in that column's SortMemberPath and marks
 * the column's sort arrow for the first key. The drag helpers resolve the cursor to a container,
 * then to an index, and use the container's midpoint to decide between before and after. All
 * members are static and act only on the controls passed in.
 */
using Microsoft.VisualBasic.CompilerServices;
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    using ItemsControl = System.Windows.Controls.ItemsControl;

    /// <summary>
    /// Helper utility for ItemsControl
    /// </summary>
    public sealed class ItemsControlHelper
    {

        private ItemsControlHelper()
        {
        }

        /// <summary>
        /// Token for sorting columns
        /// </summary>
        public const string SortAscendingToken = "[+]";
        /// <summary>
        /// Suffix that marks a sort key as descending, e.g. "Name[-]".
        /// </summary>
        public const string SortDescendingToken = "[-]";

        /// <summary>
        /// Initialize sorting for ItemsControl
        /// </summary>
        /// <param name="itemsCtrl">ItemsControl to initialize</param>
        /// <param name="defaultSortPath">Path to default sorting</param>
        /// <remarks>ICollectionView should be used for custom sources instead of regular collections</remarks>
        public static void InitDefaultSort(ItemsControl itemsCtrl, string defaultSortPath)
        {
            // When ItemsSource is already a collection view, the method returns without touching
            // that view's sorting.
            if (!(itemsCtrl.ItemsSource is ICollectionView))
            {
                DataGrid grid = null;
                if (itemsCtrl is DataGrid)
                {
                    grid = (DataGrid)itemsCtrl;
                }

                // Existing sort descriptions are cleared even when defaultSortPath is empty, so an
                // empty path removes sorting without a Refresh call.
                itemsCtrl.Items.SortDescriptions.Clear();
                if (!string.IsNullOrEmpty(defaultSortPath))
                {
                    // Dots separate sort keys, so "Name[-].Age" sorts by Name descending, then by
                    // Age ascending. Segments are trimmed, and blank segments are skipped.
                    var multiPath = defaultSortPath.Split('.').Select(x => x.Trim());
                    foreach (var singlePath in multiPath)
                    {
                        if (!string.IsNullOrWhiteSpace(singlePath))
                        {
                            var direction = ListSortDirection.Ascending;
                            string path = singlePath;
                            // The direction suffix is stripped from the path; a key with no suffix
                            // sorts ascending.
                            if (path.EndsWith(SortDescendingToken))
                            {
                                direction = ListSortDirection.Descending;
                                path = path.Substring(0, path.Length - SortDescendingToken.Length);
                            }
                            else if (path.EndsWith(SortAscendingToken))
                            {
                                direction = ListSortDirection.Ascending;
                                path = path.Substring(0, path.Length - SortAscendingToken.Length);
                            }

                            DataGridBoundColumn column = null;
                            if (grid != null)
                            {
                                // On a DataGrid, the key is matched against column binding paths,
                                // and a matching column's SortMemberPath replaces the key as the
                                // property actually sorted.
                                column = GetColumnFromBindingPath(grid, path);
                                if (column != null && !string.IsNullOrWhiteSpace(column.SortMemberPath))
                                {
                                    path = column.SortMemberPath;
                                }
                            }

                            var description = new SortDescription(path, direction);
                            itemsCtrl.Items.SortDescriptions.Add(description);
                            // Only the first sort key sets the column's SortDirection, so the
                            // header arrow reflects the primary sort.
                            if (column != null && itemsCtrl.Items.SortDescriptions.Count == 1)
                            {
                                column.SortDirection = direction;
                            }
                        }
                    }

                    // Reapplies the view with the new sort descriptions.
                    itemsCtrl.Items.Refresh();
                }
            }
        }

        /// <summary>
        /// Gets column by index from binding path
        /// </summary>
        /// <param name="grid"></param>
        /// <param name="path"></param>
        /// <returns></returns>
        protected static DataGridBoundColumn GetColumnFromBindingPath(DataGrid grid, string path)
        {
            // Returns the first bound column whose Binding path equals the given path under a
            // binary, case-sensitive compare; columns with non-Binding bindings or null paths are
            // skipped, and null is returned when none match.
            foreach (var dgColumn in grid.Columns)
            {
                if (dgColumn is DataGridBoundColumn column)
                {
                    if (column.Binding is Binding binding && binding.Path != null && Operators.CompareString(path, binding.Path.Path, false) == 0)
                    {
                        return column;
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Initialize grouping for ItemsControl
        /// </summary>
        /// <param name="itemsCtrl">ItemsControl to initialize</param>
        /// <param name="groupingPath">Path to grouping</param>
        public static void InitGrouping(ItemsControl itemsCtrl, string groupingPath)
        {
            if (!string.IsNullOrEmpty(groupingPath))
            {
                // Replaces any existing grouping with one group level; an empty path leaves the
                // current grouping as it is.
                itemsCtrl.Items.GroupDescriptions.Clear();
                itemsCtrl.Items.GroupDescriptions.Add(new PropertyGroupDescription(groupingPath));
            }
        }

        /// <summary>
        /// Initialize grouping for ItemsControl
        /// </summary>
        /// <param name="itemsCtrl">ItemsControl to initialize</param>
        /// <param name="defaultGroupStyle">GroupStyle to initialize</param>
        public static void InitDefaultGroupStyle(ItemsControl itemsCtrl, GroupStyle defaultGroupStyle)
        {
            // Adds the style only when the control has none, so repeated calls do not stack group
            // styles.
            if (defaultGroupStyle != null && itemsCtrl.GroupStyle.Count == 0)
            {
                itemsCtrl.GroupStyle.Add(defaultGroupStyle);
            }
        }

        /// <summary>
        /// Updates filtering for collection
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <param name="predicate"></param>
        public static void UpdateFiltering(ItemsControl itemsCtrl, Predicate<object> predicate)
        {
            // Assigning null removes filtering from the item view.
            itemsCtrl.Items.Filter = predicate;
        }

        /// <summary>
        /// Gets items source item type
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <returns></returns>
        public static Type GetItemsSourceItemType(ItemsControl itemsCtrl)
        {
            var src = itemsCtrl.ItemsSource;
            if (src != null)
            {
                // Passes the runtime type of the source, not its declared type, to
                // TypeHelper.GetElementType.
                return ixdeMex.Framework.WPF.Helpers.TypeHelper.GetElementType(src.GetType());
            }

            return null;
        }

        /// <summary>
        /// Get item index from drag position
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <param name="e"></param>
        /// <returns></returns>
        public static int GetItemIndexFromPosition(ItemsControl itemsCtrl, DragEventArgs e)
        {
            var position = e.GetPosition(itemsCtrl);
            return GetItemIndexFromPosition(itemsCtrl, position);
        }

        /// <summary>
        /// Get item index from drag position
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <param name="relativeMousePosition"></param>
        /// <returns></returns>
        public static int GetItemIndexFromPosition(ItemsControl itemsCtrl, Point relativeMousePosition)
        {
            var itemIndex = -1;
            if (itemsCtrl != null)
            {
                // First tries a direct container lookup at the point, then a lookup that uses the
                // items panel's orientation. The result stays -1 when the control is null or no
                // container is found.
                var container = itemsCtrl.GetItemContainerAt(relativeMousePosition);
                if (container == null)
                {
                    container = itemsCtrl.GetItemContainerAt(relativeMousePosition, itemsCtrl.GetItemsPanelOrientation());
                }

                if (container != null)
                {
                    itemIndex = itemsCtrl.ItemContainerGenerator.IndexFromContainer(container);
                }
            }

            return itemIndex;
        }

        /// <summary>
        /// Get closest container for cursor position
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <param name="relativeMousePosition"></param>
        /// <param name="orientation"></param>
        /// <returns></returns>
        public static UIElement GetClosestContainerFromPosition(ItemsControl itemsCtrl, Point relativeMousePosition, Orientation orientation)
        {
            var container = itemsCtrl.GetItemContainerAt(relativeMousePosition);
            if (container == null)
            {
                container = itemsCtrl.GetItemContainerAt(relativeMousePosition, orientation);
            }

            return container;
        }

        /// <summary>
        /// Gets item index when dragging item - e.g when moving items inside collection by drag mouse
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <param name="e"></param>
        /// <param name="orientation"></param>
        /// <param name="currentItemIndex"></param>
        /// <returns></returns>
        public static int GetDragMoveIndex(ItemsControl itemsCtrl, DragEventArgs e, Orientation orientation, int currentItemIndex)
        {
            var relativePosition = e.GetPosition(itemsCtrl);
            // The target container must have a non-zero laid-out size, and the dragged item must
            // have a valid index.
            if (GetClosestContainerFromPosition(itemsCtrl, relativePosition, orientation) is FrameworkElement container)
            {
                if (container.ActualWidth > 0d && container.ActualHeight > 0d && currentItemIndex >= 0)
                {
                    var newIndex = itemsCtrl.ItemContainerGenerator.IndexFromContainer(container);
                    if (currentItemIndex != newIndex && newIndex >= 0)
                    {
                        var positionInsideContainer = e.GetPosition(container);
                        var isInFirstHalf = orientation == Orientation.Vertical ? positionInsideContainer.Y < container.ActualHeight / 2d :
                                                                                  positionInsideContainer.X < container.ActualWidth / 2d;

                        // The move is reported only once the cursor passes the target's midpoint
                        // in the direction of travel. In a vertical list with 20-pixel rows,
                        // dragging item 2 over item 5 returns 5 at Y = 12 inside the container,
                        // but -1 at Y = 8.
                        if (currentItemIndex < newIndex && !isInFirstHalf ||
                           currentItemIndex > newIndex && isInFirstHalf)
                        {
                            return newIndex;
                        }
                    }
                }
            }

            return -1;
        }

        /// <summary>
        /// Get insert position for drop - new item
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <param name="e"></param>
        /// <param name="orientation"></param>
        /// <returns></returns>
        public static int GetDragInsertIndex(ItemsControl itemsCtrl, DragEventArgs e, Orientation orientation)
        {
            // An empty control always inserts at 0.
            if (itemsCtrl.Items.Count == 0)
            {
                return 0;
            }

            var relativePosition = e.GetPosition(itemsCtrl);
            if (GetClosestContainerFromPosition(itemsCtrl, relativePosition, orientation) is FrameworkElement container)
            {
                if (container.ActualWidth > 0d && container.ActualHeight > 0d)
                {
                    var newIndex = itemsCtrl.ItemContainerGenerator.IndexFromContainer(container);
                    if (newIndex >= 0)
                    {
                        var positionInsideContainer = e.GetPosition(container);
                        var isInFirstHalf = orientation == Orientation.Vertical ? positionInsideContainer.Y < container.ActualHeight / 2d :
                                                                                  positionInsideContainer.X < container.ActualWidth / 2d;
                        // Dropping on the second half inserts after the container, e.g. the lower
                        // half of item 2 in a three-item list gives 3. That index equals Count,
                        // which means append.
                        if (!isInFirstHalf && (newIndex + 1) <= itemsCtrl.Items.Count)
                        {
                            newIndex += 1;
                        }

                        return newIndex;
                    }
                }
            }

            // Falls back to 0 when no laid-out container is under the cursor.
            return 0;
        }

        /// <summary>
        /// Checks whether ItemsControl contains specific item
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <param name="item"></param>
        /// <returns>True of False</returns>
        public static bool ContainsItem(ItemsControl itemsCtrl, object item)
        {
            // Prefers the bound ItemsSource over the Items view and compares with each element's
            // Equals.
            var items = itemsCtrl.ItemsSource ?? itemsCtrl.Items;
            return items.Cast<object>().Any(x => x.Equals(item));
        }

        /// <summary>
        /// Get item index in ItemsControl
        /// </summary>
        /// <param name="itemsCtrl"></param>
        /// <param name="item"></param>
        /// <returns>Index or -1 if invalid</returns>
        public static int IndexFromItem(ItemsControl itemsCtrl, object item)
        {
            // An item that is its own container, such as an element added directly, is used as is;
            // any other item is looked up in the generator. The result is -1 when no container has
            // been generated for it.
            DependencyObject container = item as DependencyObject;
            if (container == null || !itemsCtrl.IsItemItsOwnContainer(item))
            {
                container = itemsCtrl.ItemContainerGenerator.ContainerFromItem(item);
            }

            return container == null ? -1 : itemsCtrl.ItemContainerGenerator.IndexFromContainer(container);
        }

        /// <summary>
        /// Checks whether drag position is in tolerancein order to scroll the Items Control
        /// </summary>
        /// <param name="itemsCtrl">ItemsControl</param>
        /// <param name="scrollViewer">ScrollViewer in order to scroll</param>
        /// <param name="tolerance">Tolerance</param>
        /// <param name="offset">Offset</param>
        /// <param name="mousePosition">Where drag</param>
        public static void AutoScroll(ItemsControl itemsCtrl, ScrollViewer scrollViewer, double tolerance, double offset, Point mousePosition, Orientation orientation)
        {
            // mousePosition must be relative to itemsCtrl, because it is compared with the
            // control's actual size. With tolerance 20 and a height of 300, Y = 290 is beyond 280,
            // so the view scrolls forward by offset; Y = 10 scrolls back.
            if (itemsCtrl != null && scrollViewer != null)
            {
                if (orientation == Orientation.Vertical)
                {
                    var mouseYPosition = mousePosition.Y;
                    if (mouseYPosition < tolerance)
                    {
                        scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset - offset);
                    }
                    else if (mouseYPosition > itemsCtrl.ActualHeight - tolerance)
                    {
                        scrollViewer.ScrollToVerticalOffset(scrollViewer.VerticalOffset + offset);
                    }
                }
                else
                {
                    var mouseXPosition = mousePosition.X;
                    if (mouseXPosition < tolerance)
                    {
                        scrollViewer.ScrollToHorizontalOffset(scrollViewer.HorizontalOffset - offset);
                    }
                    else if (mouseXPosition > itemsCtrl.ActualWidth - tolerance)
                    {
                        scrollViewer.ScrollToHorizontalOffset(scrollViewer.HorizontalOffset + offset);
                    }
                }
            }
        }

    }

}
