/*
 * Gives an items control a live preview while something is dragged over it. When the dragged
 * payload is not already among the control's items, it asks CollectionItemManager to insert the
 * payload at the item under the pointer. It then moves that item as the pointer moves and removes
 * it if the pointer leaves the control's bounds. A payload that is already an item is instead
 * moved to the index under the pointer, reordering the collection. The inserted item is tracked in
 * _NewItemInfo, which a drop or a no-effect feedback clears without removing the item.
 */
using ixdeMex.Framework.Core.MVVM;
using ixdeMex.Framework.WPF.Controls.Helpers;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Interactivity;

namespace ixdeMex.Framework.WPF.Interactivity
{
    public class ItemsControlDragOverBehavior : Behavior<ItemsControl>
    {
        public static readonly DependencyProperty CollectionItemManagerProperty =
            DependencyProperty.Register("CollectionItemManager", typeof(ICollectionItemManager),
                typeof(ItemsControlDragOverBehavior),
                new PropertyMetadata(null, (d, e) => ((ItemsControlDragOverBehavior)d).OnCollectionItemManagerChanged((ICollectionItemManager)e.OldValue,
                    (ICollectionItemManager)e.NewValue)));

        /// <summary>
        /// Non-null from the first add attempt of a drag until a drop, a no-effect feedback or a
        /// removal. While set, it blocks further adds.
        /// </summary>
        private NewItemInfo _NewItemInfo;

        public ItemsControlDragOverBehavior() { }

        public ICollectionItemManager CollectionItemManager
        {
            get { return (ICollectionItemManager)GetValue(CollectionItemManagerProperty); }
            set { SetValue(CollectionItemManagerProperty, value); }
        }

        private void OnCollectionItemManagerChanged(ICollectionItemManager oldValue, ICollectionItemManager newValue)
        {
            UpdateEvents();
        }

        protected override void OnAttached()
        {
            UpdateEvents();
        }

        protected override void OnDetaching()
        {
            UnhookEvents();
        }

        private void UpdateEvents()
        {
            // Hooking waits until both the element and a manager exist, since the handlers call
            // into the manager.
            if (this.AssociatedObject != null && CollectionItemManager != null)
            {
                // Unhooking first keeps a repeated call, such as a manager change, from
                // subscribing the handlers twice. Removing a handler that was never added does
                // nothing.
                UnhookEvents();
                HookEvents();
            }
        }

        private void HookEvents()
        {
            this.AssociatedObject.PreviewDragEnter += AssociatedObject_PreviewDragEnter;
            this.AssociatedObject.PreviewDragOver += AssociatedObject_PreviewDragOver;
            this.AssociatedObject.PreviewDragLeave += AssociatedObject_PreviewDragLeave;
            this.AssociatedObject.PreviewDrop += AssociatedObject_PreviewDrop;
            this.AssociatedObject.PreviewQueryContinueDrag += AssociatedObject_PreviewQueryContinueDrag;
            this.AssociatedObject.QueryContinueDrag += AssociatedObject_QueryContinueDrag;
            this.AssociatedObject.PreviewGiveFeedback += AssociatedObject_PreviewGiveFeedback;
        }

        private void AssociatedObject_PreviewGiveFeedback(object sender, GiveFeedbackEventArgs e)
        {
            // GiveFeedback is raised on the drag source. When it reports no effect, tracking of
            // the inserted item is dropped while the item stays in the collection.
            if (e.Effects == DragDropEffects.None)
                CleanUp();
        }

        private void UnhookEvents()
        {
            this.AssociatedObject.PreviewDragEnter -= AssociatedObject_PreviewDragEnter;
            this.AssociatedObject.PreviewDragOver -= AssociatedObject_PreviewDragOver;
            this.AssociatedObject.PreviewDragLeave -= AssociatedObject_PreviewDragLeave;
            this.AssociatedObject.PreviewDrop -= AssociatedObject_PreviewDrop;
            this.AssociatedObject.PreviewQueryContinueDrag -= AssociatedObject_PreviewQueryContinueDrag;
            this.AssociatedObject.QueryContinueDrag -= AssociatedObject_QueryContinueDrag;
            this.AssociatedObject.PreviewGiveFeedback -= AssociatedObject_PreviewGiveFeedback;
        }

        private void AssociatedObject_PreviewDragEnter(object sender, DragEventArgs e)
        {
            var data = GetSourceData(e);
            // Only a payload that is present and not yet an item is inserted, and only when no
            // insert is being tracked.
            if (_NewItemInfo == null && data != null && !ItemsControlHelper.ContainsItem(this.AssociatedObject, data))
            {
                AddItem(e, data);
            }
        }

        private void AssociatedObject_PreviewDragOver(object sender, DragEventArgs e)
        {
            var data = GetSourceData(e);
            var shouldAddNew = data != null && !ItemsControlHelper.ContainsItem(this.AssociatedObject, data);
            if (_NewItemInfo == null && shouldAddNew)
            {
                AddItem(e, data);
                // Returning skips the move step for the item just inserted at the pointer's index.
                return;
            }

            MoveItemIfRequired(e, data);
        }

        private void AssociatedObject_PreviewDragLeave(object sender, DragEventArgs e)
        {
            if (_NewItemInfo != null)
            {
                // DragLeave also fires when the pointer passes between child elements, so the item
                // is removed only when the point lies outside the control's rendered size. For a
                // 200 by 100 control, (-3, 40) removes it and (50, 40) does not.
                Point point = e.GetPosition(this.AssociatedObject);
                if (point.X < 0 ||
                    point.Y < 0 ||
                    point.X > this.AssociatedObject.ActualWidth ||
                    point.Y > this.AssociatedObject.ActualHeight)
                {
                    RemoveItem();
                }
            }
        }

        private void AssociatedObject_PreviewDrop(object sender, DragEventArgs e)
        {
            // Dropping keeps the inserted item in place and only stops tracking it.
            CleanUp();
        }

        private void AssociatedObject_PreviewQueryContinueDrag(object sender, QueryContinueDragEventArgs e)
        {
            if ((e.Action != DragAction.Continue))
            {
                Console.WriteLine("End Drag");
            }
        }

        private void AssociatedObject_QueryContinueDrag(object sender, QueryContinueDragEventArgs e)
        {
            if ((e.Action != DragAction.Continue))
            {
                Console.WriteLine("End Drag");
            }
        }

        private void AddItem(DragEventArgs e, object data)
        {
            int index = ItemsControlHelper.GetItemIndexFromPosition(this.AssociatedObject, e);
            // A negative index, meaning no item is under the pointer, places the new item at the
            // last index; with 3 items that is 2.
            if (index < 0)
                index = this.AssociatedObject.Items.Count - 1;

            object newItem = null;
            // A record is kept even when the manager refuses the data, with Item null. It stops
            // repeated add attempts, moves and removal ignore it, and only a drop or no-effect
            // feedback clears it.
            if (CollectionItemManager.CanAddItem(data))
            {
                newItem = CollectionItemManager.AddItem(index, data);
            }

            _NewItemInfo = new NewItemInfo()
            {
                Item = newItem,
                CurrentIndex = index
            };
        }

        private void MoveItemIfRequired(DragEventArgs e, object data)
        {
            int newIndex = ItemsControlHelper.GetItemIndexFromPosition(this.AssociatedObject, e);

            if (newIndex >= 0)
            {
                // Without a tracked insert, the payload is looked up among the existing items, so
                // dragging an item within the control reorders it.
                int oldIndex = (_NewItemInfo == null) ? ItemsControlHelper.IndexFromItem(this.AssociatedObject, data) : _NewItemInfo.CurrentIndex;

                // For example, an item inserted at 1 with the pointer now over index 3 calls
                // MoveItem(1, 3) and records 3 as its index. A refused insert with Item null is
                // never moved.
                if (newIndex >= 0 && oldIndex >= 0 && newIndex != oldIndex && (_NewItemInfo == null || _NewItemInfo.Item != null))
                {
                    CollectionItemManager.MoveItem(oldIndex, newIndex);
                    if (_NewItemInfo != null)
                        _NewItemInfo.CurrentIndex = newIndex;
                }
            }
        }

        private void RemoveItem()
        {
            if (_NewItemInfo != null && _NewItemInfo.Item != null)
            {
                // Removes at the last recorded index, which MoveItemIfRequired keeps current.
                CollectionItemManager.RemoveItem(_NewItemInfo.CurrentIndex);
                _NewItemInfo = null;
            }
        }

        private void CleanUp()
        {
            _NewItemInfo = null;
        }

        private object GetSourceData(DragEventArgs e)
        {
            // The payload is looked up under the DragBehavior type's data format. Anything else
            // dragged in yields null and adds nothing.
            if (e.Data.GetDataPresent(typeof(DragBehavior)))
            {
                return e.Data.GetData(typeof(DragBehavior));
            }

            return null;
        }

        /// <summary>
        /// Item is what the manager returned from AddItem, or null when it refused. CurrentIndex is
        /// where the item was inserted or last moved to.
        /// </summary>
        private class NewItemInfo
        {
            private object _Item;
            private int _CurrentIndex;

            public object Item
            {
                get { return _Item; }
                set { _Item = value; }
            }

            public int CurrentIndex
            {
                get { return _CurrentIndex; }
                set { _CurrentIndex = value; }
            }
        }
    }
}
