/*
 * A ListBox that edits its own ItemsSource in response to WPF drag events, as long as that source
 * is an IList. A preview drag-enter builds a DragInfo from the incoming data and marks every
 * realized container with IsAnyItemDragging. Each drag-over auto-scrolls the list, then moves or
 * inserts the dragged item live when it comes from this list or Mode is AddOnDragOver. A drop
 * inserts an outside item in AddOnDrop mode, and leaving the control's bounds takes out a
 * previewed item. _DragInfo is the shared per-drag state: BeginDrag sets it and ResetDrag clears
 * it, and the DroppableListBoxItem containers learn their parent in
 * PrepareContainerForItemOverride.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ixdeMex.Framework.WPF.Controls.Helpers;
using ixdeMex.Framework.WPF.Interactivity;
using Microsoft.VisualBasic.CompilerServices;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// ItemsControl that supports drag and drop.
    /// </summary>
    public class DroppableListBox : ListBox
    {

        #region  Members 

        /// <summary>
        /// Found in OnApplyTemplate and handed to AutoScroll during drag-over. It stays null until
        /// a template has been applied.
        /// </summary>
        private ScrollViewer _ScrollViewer;
        /// <summary>
        /// Set by BeginDrag on drag-enter and cleared by ResetDrag. It is null whenever no drag is
        /// in progress over this control.
        /// </summary>
        private DragInfo _DragInfo;
        /// <summary>
        /// Window that hosts the control, captured in OnLoaded. GetWindow returns null when the
        /// control is not inside a Window.
        /// </summary>
        private System.Windows.Window _Window;
        /// <summary>
        /// Items panel cache, filled lazily by ItemsHost and refreshed on each template
        /// application.
        /// </summary>
        private Panel _ItemsHost;

        #endregion

        #region  Dependency Properties 

        public static readonly DependencyProperty IconFillProperty = DependencyProperty.Register("IconFill", typeof(Brush), typeof(DroppableListBox), new PropertyMetadata(null));
        public static readonly DependencyProperty IconDataProperty = DependencyProperty.Register("IconData", typeof(Geometry), typeof(DroppableListBox));
        /// <summary>
        /// Both icon sizes default to NaN rather than zero.
        /// </summary>
        public static readonly DependencyProperty IconHeightProperty = DependencyProperty.Register("IconHeight", typeof(double), typeof(DroppableListBox), new PropertyMetadata(double.NaN));
        public static readonly DependencyProperty IconWidthProperty = DependencyProperty.Register("IconWidth", typeof(double), typeof(DroppableListBox), new PropertyMetadata(double.NaN));

        public static readonly DependencyProperty IconPaddingProperty = DependencyProperty.Register("IconPadding", typeof(Thickness), typeof(DroppableListBox), new PropertyMetadata(new Thickness()));
        public static readonly DependencyProperty DropMessageProperty = DependencyProperty.Register("DropMessage", typeof(string), typeof(DroppableListBox), new PropertyMetadata(null));

        /// <summary>
        /// Read-only properties are registered with a key so only this class can set them, and the
        /// public DependencyProperty comes from the key. Static initializers run in textual order,
        /// so each key field must stay above the field that reads it; otherwise the getter returns
        /// null and the type initializer throws.
        /// </summary>
        private static DependencyPropertyKey _HighlightDropTargetPropertyKey = DependencyProperty.RegisterReadOnly("HighlightDropTarget", typeof(bool), typeof(DroppableListBox), new PropertyMetadata(false));
        private static DependencyProperty _HighlightDropTargetProperty = HighlightDropTargetPropertyKey.DependencyProperty;
        private static DependencyPropertyKey _CanDropPropertyKey = DependencyProperty.RegisterReadOnly("CanDrop", typeof(bool), typeof(DroppableListBox), new PropertyMetadata(false));
        private static DependencyProperty _CanDropProperty = CanDropPropertyKey.DependencyProperty;
        /// <summary>
        /// The change callback forwards the new boolean to OnIsDropOverChanged on the owning
        /// instance.
        /// </summary>
        private static DependencyPropertyKey _IsDropOverPropertyKey = DependencyProperty.RegisterReadOnly("IsDropOver", typeof(bool), typeof(DroppableListBox), new FrameworkPropertyMetadata(false, (d, e) => ((DroppableListBox)d).OnIsDropOverChanged(Conversions.ToBoolean(e.NewValue))));
        private static DependencyProperty _IsDropOverProperty = IsDropOverPropertyKey.DependencyProperty;
        /// <summary>
        /// Default mode is AddOnDrop: items from outside are inserted only on the drop, not
        /// previewed while hovering.
        /// </summary>
        public static readonly DependencyProperty ModeProperty = DependencyProperty.Register("Mode", typeof(DropMode), typeof(DroppableListBox), new PropertyMetadata(DropMode.AddOnDrop));

        #endregion

        #region  Constructors 

        static DroppableListBox()
        {
            // Makes WPF look up the theme style keyed to this type instead of the plain ListBox
            // style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(DroppableListBox), new FrameworkPropertyMetadata(typeof(DroppableListBox)));
        }

        public DroppableListBox()
        {
            Loaded += OnLoaded;
            Unloaded += OnUnloaded;
        }

        #endregion

        #region  Properties 

        /// <summary>
    /// Reference to the ItemsSource of the ListBox cast to IList.
    /// </summary>
        protected IList ItemsList
        {
            // Returns null when ItemsSource is unset or is not an IList. That turns ContainsItem,
            // InsertItem and MoveItem into no-ops.
            get
            {
                return ItemsSource as IList;
            }
        }

        /// <summary>
    /// Reference to the items host of the ListBox.
    /// </summary>
        protected Panel ItemsHost
        {
            get
            {
                // The lookup is retried on every access while it still returns null, for example
                // before the template has produced a panel.
                if (_ItemsHost is null)
                {
                    _ItemsHost = this.GetItemsHost();
                }

                return _ItemsHost;
            }
        }

        /// <summary>
    /// Returns the children of the items host that are of type ListBoxItem.
    /// </summary>
        protected IEnumerable<DroppableListBoxItem> Children
        {
            get
            {
                // Only children that are already in the panel are returned, and only those of type
                // DroppableListBoxItem.
                return this.ItemsHost.Children.OfType<DroppableListBoxItem>();
            }
        }

        public Brush IconFill
        {
            get
            {
                return (Brush)GetValue(IconFillProperty);
            }
            set
            {
                SetValue(IconFillProperty, value);
            }
        }

        public Geometry IconData
        {
            get
            {
                return (Geometry)GetValue(IconDataProperty);
            }
            set
            {
                SetValue(IconDataProperty, value);
            }
        }

        public double IconHeight
        {
            get
            {
                return Conversions.ToDouble(GetValue(IconHeightProperty));
            }
            set
            {
                SetValue(IconHeightProperty, value);
            }
        }

        public double IconWidth
        {
            get
            {
                return Conversions.ToDouble(GetValue(IconWidthProperty));
            }
            set
            {
                SetValue(IconWidthProperty, value);
            }
        }


        /// <summary>
    /// Indicates the padding around the drop-message icon. This is a Xaml dependency property.
    /// </summary>
        public System.Windows.Thickness IconPadding
        {
            get
            {
                return (System.Windows.Thickness)GetValue(IconPaddingProperty);
            }
            set
            {
                SetValue(IconPaddingProperty, value);
            }
        }


        /// <summary>
    /// Gets or sets the drop message. Used if no IconData has been supplied.
    /// </summary>
        public string DropMessage
        {
            get
            {
                return Conversions.ToString(GetValue(DropMessageProperty));
            }
            set
            {
                SetValue(DropMessageProperty, value);
            }
        }

        private static DependencyPropertyKey HighlightDropTargetPropertyKey
        {
            get
            {
                return _HighlightDropTargetPropertyKey;
            }
        }

        public static DependencyProperty HighlightDropTargetProperty
        {
            get
            {
                return _HighlightDropTargetProperty;
            }
        }

        /// <summary>
    /// Indicates whether the drop target should be highlighted.
    /// </summary>
        public bool HighlightDropTarget
        {
            get
            {
                return (bool)GetValue(HighlightDropTargetProperty);
            }

            private set
            {
                SetValue(HighlightDropTargetPropertyKey, value);
            }
        }

        private static DependencyPropertyKey CanDropPropertyKey
        {
            get
            {
                return _CanDropPropertyKey;
            }
        }

        public static DependencyProperty CanDropProperty
        {
            get
            {
                return _CanDropProperty;
            }
        }

        /// <summary>
    /// Indicates if the data currently being dragged can be dropped in this drag target.
    /// </summary>
        public bool CanDrop
        {
            get
            {
                return (bool)GetValue(CanDropProperty);
            }

            private set
            {
                SetValue(CanDropPropertyKey, value);
            }
        }

        private static DependencyPropertyKey IsDropOverPropertyKey
        {
            get
            {
                return _IsDropOverPropertyKey;
            }
        }

        public static DependencyProperty IsDropOverProperty
        {
            get
            {
                return _IsDropOverProperty;
            }
        }

        /// <summary>
    /// Returns if a drag is currently over the target.
    /// </summary>
        public bool IsDropOver
        {
            get
            {
                return (bool)GetValue(IsDropOverProperty);
            }

            private set
            {
                SetValue(IsDropOverPropertyKey, value);
            }
        }

        /// <summary>
    /// Handled when the IsDropOver property changed.
    /// </summary>
        private void OnIsDropOverChanged(bool value)
        {
        }

        /// <summary>
    /// Indicates how the drop should affect the list items. Only AddOnDragOver supports
    /// previews. This is a XAML dependency property.
    /// </summary>
        public DropMode Mode
        {
            get
            {
                return (DropMode)GetValue(ModeProperty);
            }

            set
            {
                SetValue(ModeProperty, value);
            }
        }

        #endregion

        #region  Event Handlers 

        private void OnLoaded(object sender, RoutedEventArgs e)
        {
            // Captured once per load. OnUnloaded does not clear it.
            _Window = Window.GetWindow(this);
        }

        private void OnUnloaded(object sender, RoutedEventArgs e)
        {
        }

        #endregion

        #region  Overrides 

        protected override void OnItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            base.OnItemsSourceChanged(oldValue, newValue);
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
            // The scroll viewer is looked up in the template so drag-over can scroll it.
            _ScrollViewer = TreeHelper.FindChild<ScrollViewer>(this, null);
            // Refreshed here because a new template can create a different items panel than the
            // one cached earlier.
            _ItemsHost = this.GetItemsHost();
        }

        /// <summary>
    /// Determines whether the item is a ListBoxItem.
    /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            // Items that are already DroppableListBoxItem instances serve as their own containers,
            // so no wrapper is generated for them.
            return item is DroppableListBoxItem;
        }

        /// <summary>
    /// Returns a new ListBoxItem as the container for the Item.
    /// </summary>
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new DroppableListBoxItem();
        }

        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            // The cast holds because GetContainerForItemOverride and IsItemItsOwnContainerOverride
            // only admit DroppableListBoxItem.
            var container = (DroppableListBoxItem)element;
            container.PrepareContainer(this);
            // MoveItem removes and reinserts the dragged item, which can generate a fresh
            // container for it. Re-flagging that container keeps the drag state visible on the new
            // instance.
            if (ReferenceEquals(_DragInfo?.DragItem, item))
            {
                container.IsDragging = true;
            }
        }

        protected override void ClearContainerForItemOverride(DependencyObject element, object item)
        {
            base.ClearContainerForItemOverride(element, item);
            var container = (DroppableListBoxItem)element;
            container.ClearContainer();
        }

        protected override void OnPreviewDragEnter(DragEventArgs e)
        {
            // Every drag-enter replaces any previous DragInfo, even one left over from an earlier
            // enter without a leave or drop.
            BeginDrag(DragDropAction.GetData(e.Data));
            base.OnPreviewDragEnter(e);
        }


        /// <summary>
    /// Called when the drag leaves the drop area.
    /// </summary>
    /// <param name="e"></param>
        protected override void OnPreviewDragLeave(DragEventArgs e)
        {
            var dragInfo = _DragInfo;
            var position = e.GetPosition(this);
            // DragLeave also fires when the pointer moves onto child elements, so the drag is
            // treated as gone only when the pointer is outside the control's rectangle. For
            // example, with ActualWidth 200, X = 150 counts as inside and nothing is reset, while
            // X = 205 resets.
            bool isInside = position.X >= 0d && position.Y >= 0d && position.X <= ActualWidth && position.Y <= ActualHeight;
            if (!isInside)
            {
                // Remove any visuals and reset
                if (dragInfo is object && Mode == DropMode.AddOnDragOver && ContainsItem(dragInfo.DragItem))
                {
                    RemoveItem(dragInfo.DragItem);
                }

                ResetDrag();
            }

            base.OnPreviewDragLeave(e);
        }

        /// <summary>
    /// Called when we are dragging over the drop area.
    /// </summary>
        protected override void OnPreviewDragOver(DragEventArgs e)
        {
            var dragInfo = _DragInfo;
            if (dragInfo is object)
            {
                var position = e.GetPosition(this);
                // Passes the pointer position and the panel orientation captured at drag start to
                // the shared auto-scroll helper, together with this control's scroll viewer.
                ItemsControlHelper.AutoScroll(this, _ScrollViewer, 60d, 20d, position, dragInfo.Orientation);
                // Items from this list always reorder live, while outside items are previewed only
                // in AddOnDragOver. The first drag-over inserts the item, so ContainsItem is true
                // afterwards and later drag-overs move it instead.
                if (dragInfo.IsChild || Mode == DropMode.AddOnDragOver)
                {
                    if (ContainsItem(dragInfo.DragItem))
                    {
                        MoveItem(dragInfo, e);
                    }
                    else
                    {
                        InsertItem(dragInfo, e);
                    }
                }
            }

            base.OnPreviewDragOver(e);
        }

        /// <summary>
    /// Called when data is dropped onto the drop target.
    /// </summary>
        protected override void OnPreviewDrop(DragEventArgs e)
        {
            base.OnPreviewDrop(e);
            var dragInfo = _DragInfo;
            if (dragInfo is object)
            {
                // An outside item in AddOnDrop mode is inserted only now, at the drop position. An
                // item from this list has already been moved during drag-over, so only its
                // container's dragging flag is cleared.
                if (Mode == DropMode.AddOnDrop && dragInfo.IsChild == false)
                {
                    InsertItem(dragInfo, e);
                }
                else if (dragInfo.IsChild)
                {
                    var container = dragInfo.GetCurrentContainerForDragItem();
                    if (container is object)
                    {
                        container.IsDragging = false;
                    }
                }
            }

            // Runs whether or not a drag was tracked, so the flags are always cleared after a
            // drop.
            ResetDrag();
        }

        #endregion

        #region  Drag/Drop methods 

        /// <summary>
    /// Returns if the specified item belongs to this Data collection.
    /// </summary>
        public bool ContainsItem(object item)
        {
            var list = ItemsList;
            if (list is object)
            {
                // IList.Contains uses the list's own equality, so an equal but distinct object
                // also counts as contained.
                return list.Contains(item);
            }

            return false;
        }

        /// <summary>
    /// Adds a new item to the ParentListBox at the specified location.
    /// </summary>
        private void InsertItem(DragInfo info, DragEventArgs e)
        {
            var list = ItemsList;
            if (list is object)
            {
                // A negative index from the helper means no insertion point was found, and the
                // list is left unchanged.
                int index = ItemsControlHelper.GetDragInsertIndex(this, e, info.Orientation);
                if (index >= 0)
                {
                    list.Insert(index, info.DragItem);
                }
            }
        }

        /// <summary>
    /// Moves an Item in the ParentListBox to the specified location.
    /// </summary>
        private void MoveItem(DragInfo info, DragEventArgs e)
        {
            var list = ItemsList;
            if (list is object)
            {
                // IndexOf returns -1 when the item is missing. In that case nothing is removed and
                // the item is only inserted.
                int currentIndex = list.IndexOf(info.DragItem);
                int newIndex = ItemsControlHelper.GetDragMoveIndex(this, e, info.Orientation, currentIndex);
                if (newIndex >= 0)
                {
                    // Removing before inserting shifts later indexes. For example, with [A,B,C]
                    // and A moved to newIndex 2: RemoveAt(0) gives [B,C], then Insert(2, A) gives
                    // [B,C,A].
                    if (currentIndex >= 0)
                    {
                        list.RemoveAt(currentIndex);
                    }

                    list.Insert(newIndex, info.DragItem);
                }
            }
        }

        /// <summary>
    /// Occurs when a drag operation begins.
    /// </summary>
        private void BeginDrag(object dragContent)
        {
            // The DragInfo is built first so the flags below apply to a drag whose item is already
            // known.
            _DragInfo = new DragInfo(this, dragContent);
            IsDropOver = true;
            SetIsAnyItemDragging(true);
        }


        /// <summary>
    /// Resets any state specific to a single drag action.
    /// </summary>
        private void ResetDrag()
        {
            // The dragging flag is cleared on whichever container currently shows the item, before
            // the reference to the item is dropped.
            var Container = _DragInfo?.GetCurrentContainerForDragItem();
            if (Container is object)
            {
                Container.IsDragging = false;
            }

            _DragInfo = null;
            IsDropOver = false;
            SetIsAnyItemDragging(false);
        }

        /// <summary>
    /// Removes the specified item from the data collection.
    /// </summary>
        public void RemoveItem(object target)
        {
            // Any exception from the cast or from Remove is caught and discarded, so a null,
            // non-IList or fixed-size source simply stays as it is. The ProjectData calls set and
            // then clear Visual Basic's error state.
            try
            {
                ((IList)ItemsSource).Remove(target);
            }
            catch (Exception ex)
            {
                ProjectData.SetProjectError(ex);
                ProjectData.ClearProjectError();
            }
        }

        /// <summary>
    /// Sets whether any items are currently being dragged.
    /// </summary>
        private void SetIsAnyItemDragging(bool value)
        {
            // Only containers already in the items panel are updated. Containers created later
            // keep the default false.
            foreach (var child in Children)
            {
                child.IsAnyItemDragging = value;
            }
        }

        #endregion

        #region  Drag Info 

        /// <summary>
    /// Provides storage for drag/drop information.
    /// </summary>
        private class DragInfo
        {
            /// <summary>
            /// Captured once when a drag enters the parent list and read until ResetDrag discards
            /// it.
            /// </summary>
            private DroppableListBox _Parent;
            private Orientation _Orientation;
            private DroppableListBoxItem _DragContainer;
            private object _DragItem;
            private bool _IsChild;

            /// <summary>
        /// Creates a new DragInfo instance.
        /// </summary>
            public DragInfo(DroppableListBox parent, object dragContent)
            {
                _Parent = parent;
                // The orientation is read once at drag start, and both auto-scroll and index
                // calculation use it for the whole drag.
                _Orientation = parent.GetItemsPanelOrientation();
                // When the data is a DroppableListBoxItem, the dragged item is that container's
                // captured Item, and IsChild is true only if the container belongs to this same
                // list. Any other data is used as the item itself, with IsChild false and
                // DragContainer null.
                if (dragContent is DroppableListBoxItem)
                {
                    _DragContainer = (DroppableListBoxItem)dragContent;
                    _DragItem = DragContainer.Item;
                    _IsChild = ReferenceEquals(DragContainer.ParentListBox, parent);
                }
                else
                {
                    _DragItem = dragContent;
                }
            }

            public Orientation Orientation
            {
                get
                {
                    return _Orientation;
                }
            }

            /// <summary>
        /// The ListBoxItem that contains the item being dragged.
        /// </summary>
            public DroppableListBoxItem DragContainer
            {
                get
                {
                    return _DragContainer;
                }
            }

            /// <summary>
        /// The item being dragged.
        /// </summary>
            public object DragItem
            {
                get
                {
                    return _DragItem;
                }
            }

            /// <summary>
        /// Indicates whether the drag item belongs to this list.
        /// </summary>
            public bool IsChild
            {
                get
                {
                    return _IsChild;
                }
            }

            /// <summary>
        /// Returns the container for the item being dragged if it still exists.
        /// </summary>
            public DroppableListBoxItem GetCurrentContainerForDragItem()
            {
                // Asks the parent's generator for the container by item. The result is null when
                // the item is not in the list or its container has not been generated.
                return _Parent.ItemContainerGenerator.ContainerFromItem(DragItem) as DroppableListBoxItem;
            }
        }

        #endregion
    }
}
