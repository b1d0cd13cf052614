/*
 * Extends GridSplitter so that setting IsCollapsed hides both the splitter and the element given
 * in CollapsibleElement, and clearing it shows both again. A change to either of those properties
 * runs Update, which calls Collapse or Expand. When the effective direction is Rows, Collapse
 * saves a fixed pixel row height into CollapsibleElementSize. It then sets the row to Auto with
 * MinHeight 0, so the row shrinks to nothing. Expand writes the saved height and
 * CollapsibleElementMinSize back. For columns only visibility changes. GetEffectiveResizeDirection
 * turns Auto into a concrete direction from alignment and size.
 */
using Microsoft.VisualBasic.CompilerServices;

using System.Windows.Controls;
using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// A GridSplitter, which provides the ability to completely collapse the adjacent UIElement
    /// </summary>
    public class CollapsibleGridSplitter : GridSplitter
    {
        /// <summary>
        /// Default false; both this and CollapsibleElement call Update when changed, so setting the
        /// element after IsCollapsed is already true still collapses it.
        /// </summary>
        public static DependencyProperty IsCollapsedProperty = DependencyProperty.Register("IsCollapsed", typeof(bool), typeof(CollapsibleGridSplitter), new FrameworkPropertyMetadata((object)false, (sender, e) => ((CollapsibleGridSplitter)sender).Update()));
        public bool IsCollapsed
        {
            get
            {
                return Conversions.ToBoolean(GetValue(IsCollapsedProperty));
            }

            set
            {
                SetValue(IsCollapsedProperty, value);
            }
        }

        public static DependencyProperty CollapsibleElementProperty = DependencyProperty.Register("CollapsibleElement", typeof(UIElement), typeof(CollapsibleGridSplitter), new FrameworkPropertyMetadata((object)null, (sender, e) => ((CollapsibleGridSplitter)sender).Update()));
        public UIElement CollapsibleElement
        {
            get
            {
                return (UIElement)GetValue(CollapsibleElementProperty);
            }

            set
            {
                SetValue(CollapsibleElementProperty, value);
            }
        }

        /// <summary>
        /// Default NaN, meaning no height has been saved; Expand changes no row sizes until
        /// Collapse has stored a pixel height here, or the caller has set one.
        /// </summary>
        public static DependencyProperty CollapsibleElementSizeProperty = DependencyProperty.Register("CollapsibleElementSize", typeof(double), typeof(CollapsibleGridSplitter), new FrameworkPropertyMetadata((object)double.NaN));
        public double CollapsibleElementSize
        {
            get
            {
                return Conversions.ToDouble(GetValue(CollapsibleElementSizeProperty));
            }

            set
            {
                SetValue(CollapsibleElementSizeProperty, value);
            }
        }

        /// <summary>
        /// Reapplied as the row's MinHeight on expand, because Collapse sets MinHeight to 0 and
        /// keeps no record of the old value.
        /// </summary>
        public static DependencyProperty CollapsibleElementMinSizeProperty = DependencyProperty.Register("CollapsibleElementMinSize", typeof(double), typeof(CollapsibleGridSplitter), new FrameworkPropertyMetadata((object)0d));
        public double CollapsibleElementMinSize
        {
            get
            {
                return Conversions.ToDouble(GetValue(CollapsibleElementMinSizeProperty));
            }

            set
            {
                SetValue(CollapsibleElementMinSizeProperty, value);
            }
        }

        /// <summary>
        /// Last direction worked out from a non-zero size; it is used once the splitter is
        /// collapsed to zero size, and defaults to Columns.
        /// </summary>
        private GridResizeDirection _lastSizedDirection = GridResizeDirection.Columns;

        private void Update()
        {
            if (IsCollapsed)
            {
                Collapse();
            }
            else
            {
                Expand();
            }
        }

        private void Collapse()
        {
            // The splitter hides itself even when no CollapsibleElement is set.
            Visibility = Visibility.Collapsed;
            if (CollapsibleElement is not null)
            {
                CollapsibleElement.Visibility = Visibility.Collapsed;
                if (GetEffectiveResizeDirection() == GridResizeDirection.Rows)
                {
                    var rowDefinition = GetElementRowDefinition();
                    if (rowDefinition is null)
                    {
                        // No usable row definition means no sizing change, although both the
                        // splitter and the element are already hidden.
                        return;
                    }

                    // Only a pixel height is saved; for Auto or star rows nothing is saved, so
                    // CollapsibleElementSize keeps its earlier value, NaN if none.
                    if (rowDefinition?.Height.IsAuto == false && rowDefinition?.Height.IsStar == false)
                    {
                        CollapsibleElementSize = rowDefinition.Height.Value;
                    }

                    // An Auto row holding only collapsed content takes no height, and MinHeight 0
                    // removes any floor that would keep the gap open.
                    rowDefinition.Height = new GridLength(0d, GridUnitType.Auto);
                    rowDefinition.MinHeight = 0d;
                }
            }
        }

        private void Expand()
        {
            Visibility = Visibility.Visible;
            if (CollapsibleElement is not null)
            {
                CollapsibleElement.Visibility = Visibility.Visible;
                // NaN means nothing was saved, so only visibility is restored and the row keeps
                // whatever height it has.
                if (!double.IsNaN(CollapsibleElementSize))
                {
                    if (GetEffectiveResizeDirection() == GridResizeDirection.Rows)
                    {
                        var rowDefinition = GetElementRowDefinition();
                        if (rowDefinition is not null)
                        {
                            // The one-argument GridLength constructor gives a pixel length, so a
                            // saved 150 becomes a fixed 150-pixel row.
                            rowDefinition.Height = new GridLength(CollapsibleElementSize);
                            rowDefinition.MinHeight = CollapsibleElementMinSize;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Looks up the element's row in the splitter's parent Grid; it returns null when the
        /// parent is not a Grid or the row index is past the defined rows, for example any row in a
        /// Grid with no RowDefinitions.
        /// </summary>
        private RowDefinition GetElementRowDefinition()
        {
            if (Parent is Grid parentGrid)
            {
                int row = Grid.GetRow(CollapsibleElement);
                if (row <= parentGrid.RowDefinitions.Count - 1)
                {
                    return parentGrid.RowDefinitions[row];
                }
            }

            return null;
        }

        /// <summary>
        /// Column counterpart of GetElementRowDefinition, with the same null cases for a non-Grid
        /// parent or an index past the defined columns.
        /// </summary>
        private ColumnDefinition GetElementColumnDefinition()
        {
            if (Parent is Grid parentGrid)
            {
                int column = Grid.GetColumn(CollapsibleElement);
                if (column <= parentGrid.ColumnDefinitions.Count - 1)
                {
                    return parentGrid.ColumnDefinitions[column];
                }
            }

            return null;
        }

        /// <summary>
        /// An explicit ResizeDirection is returned as is. For Auto, a non-stretched horizontal
        /// alignment means Columns and a non-stretched vertical alignment means Rows. Otherwise the
        /// longer side decides: 300×5 gives Rows and 5×300 gives Columns.
        /// </summary>
        private GridResizeDirection GetEffectiveResizeDirection()
        {
            if (ResizeDirection == GridResizeDirection.Auto)
            {
                if (this.HorizontalAlignment != HorizontalAlignment.Stretch)
                {
                    return GridResizeDirection.Columns;
                }
                else if (this.VerticalAlignment != VerticalAlignment.Stretch)
                {
                    return GridResizeDirection.Rows;
                }
                else if (ActualWidth == 0d && ActualHeight == 0d)
                {
                    // Collapsed or not yet laid out: keep the direction seen while it had a size.
                    return _lastSizedDirection;
                }
                else if (ActualWidth > ActualHeight)
                {
                    // Only decisions made from a real size are remembered, so a later zero-size
                    // call still sees this direction.
                    _lastSizedDirection = GridResizeDirection.Rows;
                    return GridResizeDirection.Rows;
                }
                else
                {
                    _lastSizedDirection = GridResizeDirection.Columns;
                    return GridResizeDirection.Columns;
                }
            }
            else
            {
                return ResizeDirection;
            }
        }
    }
}
