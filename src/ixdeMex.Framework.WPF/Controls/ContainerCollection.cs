/*
 * Keeps a read-only observable list of containers, one per item in the IEnumerable a source object
 * holds in a given dependency property, in the same order. A PropertyChangeNotifier reports when
 * the property gets a new value, which rebuilds the whole list and moves the collection-changed
 * subscription to that value; changes inside the current collection are mirrored item by item.
 * Containers leaving the list go on a stack and are reused before new ones are created, and a
 * private attached property records each container's item.
 */
using ixdeMex.Framework.Core.Collections;
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// T needs a parameterless constructor because the default CreateContainer builds containers
    /// with new T().
    /// </summary>
    public class ContainerCollection<T> : ReadOnlyObservableCollection<T> where T : DependencyObject, new()
    {
        private readonly DependencyObject _Source;
        private readonly DependencyProperty _SourceProperty;
        /// <summary>
        /// Containers released by ClearContainerForItem; PrepareItemContainer pops from here first,
        /// so the most recently released one is reused first.
        /// </summary>
        private readonly Stack<T> _UnusedContainers;
        private readonly PropertyChangeNotifier _SourcePropertyChangedNotifier;
        private readonly BindableCollection<T> _ContainerItems;
        /// <summary>
        /// Being declared in a generic class, each closed ContainerCollection&lt;T&gt; registers
        /// its own attached property.
        /// </summary>
        private static readonly DependencyProperty ItemForItemContainerProperty = DependencyProperty.RegisterAttached("ItemForItemContainer", typeof(object), typeof(ContainerCollection<T>), new FrameworkPropertyMetadata());

        public ContainerCollection(DependencyObject source, DependencyProperty sourceProperty) : base(new BindableCollection<T>())
        {
            _UnusedContainers = new Stack<T>();
            if (source is null)
            {
                throw new ArgumentNullException(nameof(source));
            }

            if (sourceProperty is null)
            {
                throw new ArgumentNullException(nameof(sourceProperty));
            }

            // The property type must be exactly IEnumerable; one declared as IList or object is
            // rejected even though its values could be enumerated.
            if (sourceProperty.PropertyType != typeof(IEnumerable))
            {
                throw new ArgumentException("DependencyProperty must be of type IEnumerable", nameof(sourceProperty));
            }

            _Source = source;
            _SourceProperty = sourceProperty;
            _SourcePropertyChangedNotifier = new PropertyChangeNotifier(source, sourceProperty);
            // Items is the list passed to the base constructor, so changes made through this field
            // raise the read-only wrapper's own notifications.
            _ContainerItems = (BindableCollection<T>) Items;
            _SourcePropertyChangedNotifier.ValueChanged += OnSourceChanged;

            // Fills the list from the current value; a null value gives an empty list because
            // Insert skips null.
            Reset(true);
            var sourceINotifyCollectionChanged = SourceItems as INotifyCollectionChanged;
            if (sourceINotifyCollectionChanged is object)
            {
                // The event manager follows the weak event pattern, so the source collection does
                // not keep this collection alive.
                CollectionChangedEventManager.AddHandler(sourceINotifyCollectionChanged, OnSourceMarkersCollectionChanged);
            }
        }

        private static object GetItemForItemContainer(T container)
        {
            // Reads only the local value, so a container without a link yields
            // DependencyProperty.UnsetValue rather than null.
            return container.ReadLocalValue(ItemForItemContainerProperty);
        }

        private static void SetItemForItemContainer(T container, object item)
        {
            container.SetValue(ItemForItemContainerProperty, RuntimeHelpers.GetObjectValue(item));
        }

        private static void ClearItemForItemContainer(T container)
        {
            container.ClearValue(ItemForItemContainerProperty);
        }

        protected IEnumerable SourceItems
        {
            get
            {
                return (IEnumerable) _Source.GetValue(_SourceProperty);
            }
        }

        private void OnSourceChanged(object sender, ValueChangedEventArgs e)
        {
            // Remove handler for oldValue.CollectionChanged
            var oldValueINotifyCollectionChanged = e.OldValue as INotifyCollectionChanged;
            if (oldValueINotifyCollectionChanged is object)
            {
                // Unsubscribes before Reset so events from the discarded collection stop reaching
                // OnSourceMarkersCollectionChanged.
                CollectionChangedEventManager.RemoveHandler(oldValueINotifyCollectionChanged, OnSourceMarkersCollectionChanged);
            }

            Reset(true);

            // Add handler for newValue.CollectionChanged (if possible)
            var newValueINotifyCollectionChanged = e.NewValue as INotifyCollectionChanged;
            if (newValueINotifyCollectionChanged is object)
            {
                CollectionChangedEventManager.AddHandler(newValueINotifyCollectionChanged, OnSourceMarkersCollectionChanged);
            }
        }

        private void OnSourceMarkersCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            switch (e.Action)
            {
                case NotifyCollectionChangedAction.Add:
                {
                    Insert(e.NewItems, e.NewStartingIndex);
                    break;
                }

                case NotifyCollectionChangedAction.Remove:
                {
                    Remove(e.OldItems, e.OldStartingIndex);
                    break;
                }

                case NotifyCollectionChangedAction.Replace:
                {
                    Remove(e.OldItems, e.OldStartingIndex);
                    // The new items go in at the position the old ones left.
                    Insert(e.NewItems, e.OldStartingIndex);
                    break;
                }

                case NotifyCollectionChangedAction.Move:
                {
                    // Pooled containers pop in reverse order of release: moving a and b from 5
                    // removes index 6 then 5, so a's container is popped first and goes back to a,
                    // then b's to b.
                    Remove(e.OldItems, e.OldStartingIndex);
                    Insert(e.OldItems, e.NewStartingIndex);
                    break;
                }

                case NotifyCollectionChangedAction.Reset:
                {
                    Reset(false);
                    break;
                }
            }
        }

        private void Insert(IEnumerable items, int index)
        {
            if (items is object)
            {
                foreach (object item in items)
                {
                    var container = PrepareItemContainer(RuntimeHelpers.GetObjectValue(item));
                    // index advances so new items keep their order: [a, b] at 3 puts a at 3 and b
                    // at 4; checked arithmetic throws on overflow instead of wrapping.
                    _ContainerItems.Insert(index, container);
                    index = checked(index + 1);
                }
            }
        }

        private void Remove(IEnumerable items, int index)
        {
            if (items is object)
            {
                int count = items.Count();
                int loopTo = index;
                int loopTo1 = checked(index + count - 1);
                // Removes the affected positions from the highest down so lower indices still to
                // be read don't shift: two items at 5 remove this[6], then this[5].
                for (int i = loopTo1; i >= loopTo; i -= 1)
                {
                    var container = this[i];
                    _ContainerItems.Remove(container);
                    // The container leaves the visible list before its link is cleared and it is
                    // pooled.
                    ClearContainerForItem(container);
                }
            }
        }

        private void Clear()
        {
            // Snapshots the containers because the list is emptied before each one is released.
            var containers = _ContainerItems.ToList();
            _ContainerItems.Clear();
            foreach (var container in containers)
            {
                ClearContainerForItem(container);
            }
        }

        private void Reset(bool sourceChanged)
        {
            // Every container is released first, so the following Insert reuses them for the items
            // of the current value.
            Clear();
            Insert(SourceItems, 0);
        }

        public T GetContainerForItem(object item)
        {
            // Linear search comparing the stored item with == on object, that is by reference;
            // returns null when no container holds the item.
            return _ContainerItems.FirstOrDefault(x => GetItemForItemContainer(x) == item);
        }

        protected virtual T CreateContainer()
        {
            return new T();
        }

        private T PrepareItemContainer(object item)
        {
            // A reused container carries no item link, since ClearContainerForItem removed it
            // before pushing.
            var container = _UnusedContainers.Count > 0 ? _UnusedContainers.Pop() : CreateContainer();
            // not virtual since user cannot override
            SetItemForItemContainer(container, RuntimeHelpers.GetObjectValue(item));
            // virtual for users to override
            PrepareItemContainerOverride(container, RuntimeHelpers.GetObjectValue(item));
            return container;
        }

        /// <summary>
        /// Runs on each container, new or reused, after its item link is set and before it enters
        /// the list; the base does nothing.
        /// </summary>
        protected virtual void PrepareItemContainerOverride(T container, object item)
        {
        }

        private void ClearContainerForItem(T container)
        {
            // The item is read before the link is cleared so the override still receives it.
            object item = RuntimeHelpers.GetObjectValue(GetItemForItemContainer(container));
            // virtual for users to override
            ClearContainerForItemOverride(container, RuntimeHelpers.GetObjectValue(item));
            // not virtual since user cannot override
            ClearItemForItemContainer(container);
            _UnusedContainers.Push(container);
        }

        /// <summary>
        /// Runs after the container has left the list, while its item link still exists; the base
        /// does nothing.
        /// </summary>
        protected virtual void ClearContainerForItemOverride(T container, object item)
        {
        }
    }
}
