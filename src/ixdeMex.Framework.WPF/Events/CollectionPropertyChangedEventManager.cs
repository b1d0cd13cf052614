using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Runtime.CompilerServices;

namespace ixdeMex.Framework.WPF.Events
{
    /// <summary>
    ///    EventManager Class that is similar to <see cref="PropertyChangedEventManager"/>, and also accepts specification of
    ///    property name.
    /// </summary>
    public class CollectionPropertyChangedEventManager<T> : IDisposable where T : INotifyPropertyChanged
    {
        // Just keeping track of how many times the reference occurs in the set.  Can't
        // use SortedSet<T>, as we don't know T implements IComparable
        private bool _Disposed;
        /// <summary>
        /// Kept so Reset can re-read the contents and Dispose can unsubscribe; null after Dispose.
        /// </summary>
        private IEnumerable<T> _Collection;
        private EventHandler<PropertyChangedEventArgs> _Handler;
        private readonly string _PropertyName;
        /// <summary>
        /// Maps each distinct item to its occurrence count. A handler is attached once per distinct
        /// item. An item added twice has count 2 and stays watched until both copies are removed.
        /// </summary>
        private readonly Dictionary<T, int> _Items;

        /// <summary>
        ///    Uses dictionary object identity as hashing mechanism - used because T objects may
        ///    override GetHashCode().
        /// </summary>
        private class ObjectIdentityComparer : IEqualityComparer<T>
        {
            /// <summary>Implements reference-only equality</summary>
            public bool Equals(T x, T y)
            {
                return object.ReferenceEquals(x, y);
            }

            /// <summary>
            /// Identity hash that ignores any GetHashCode override, consistent with the
            /// ReferenceEquals check above.
            /// </summary>
            public int GetHashCode(T obj)
            {
                return RuntimeHelpers.GetHashCode(obj);
            }
        }

        /// <summary>
        ///    Create a CollectionPropertyChangedEventManager that wraps the provided collection with an event handler
        ///    that is called back when the collection, or any of the child messages changes.
        /// </summary>
        /// <param name="collection">Collection to monitor</param>
        /// <param name="handler">Handler to call back when any collection or child items change</param>
        internal CollectionPropertyChangedEventManager( IEnumerable<T> collection, EventHandler<PropertyChangedEventArgs> handler, string propertyName = "" )
        {
            this._Items = new Dictionary<T, int>( new ObjectIdentityComparer() );

            if ( collection == null )
            {
                throw new ArgumentNullException( nameof( collection ) );
            }
            // Collection change notifications are required to keep the tracked items in sync.
            if ( !(collection is INotifyCollectionChanged) )
            {
                throw new ArgumentException( "collection must implement INotifyCollectionChanged" );
            }
            if ( handler == null )
            {
                throw new ArgumentNullException( nameof( handler ) );
            }

            this._Collection = collection;
            this._Handler = handler;
            // Null is normalised to empty; an empty name makes PropertyChangedEventManager report
            // every property.
            this._PropertyName = propertyName ?? "";

            // Existing items are counted before the collection subscription starts.
            AddRange( collection );
            // Subscribed through the weak event manager, so the collection does not keep this
            // instance alive. Dispose stops the callbacks.
            CollectionChangedEventManager.AddHandler( ( INotifyCollectionChanged ) collection, this.CollectionChanged );
        }

        /// <summary>
        ///    Handle any collection events that happen on the collection and make sure to monitor the items within
        ///    it for their own changes.
        /// </summary>
        private void CollectionChanged( object sender, NotifyCollectionChangedEventArgs e )
        {
            switch ( e.Action )
            {
                case NotifyCollectionChangedAction.Add:
                    AddRange( e.NewItems.Cast<T>() );
                    break;

                case NotifyCollectionChangedAction.Remove:
                    RemoveRange( e.OldItems.Cast<T>() );
                    break;

                case NotifyCollectionChangedAction.Replace:
                    // New items are added before old ones are removed. An item replaced by itself
                    // therefore never reaches count zero and keeps its handler.
                    AddRange( e.NewItems.Cast<T>() );
                    RemoveRange( e.OldItems.Cast<T>() );
                    break;

                // Move keeps the same items, so the counts do not change.
                case NotifyCollectionChangedAction.Move:
                    break; // No Change

                case NotifyCollectionChangedAction.Reset:
                    Reset();
                    break;

                default:
                    throw new NotSupportedException();
            }
        }

        private void AddRange( IEnumerable<T> newItems )
        {
            foreach ( T item in newItems )
            {
                if ( _Items.ContainsKey( item ) )
                {
                    _Items[item] += 1;
                }
                else
                {
                    _Items.Add( item, 1 );
                    PropertyChangedEventManager.AddHandler( item, this.ChildPropertyChanged, _PropertyName );
                }
            }
        }

        private void RemoveRange( IEnumerable<T> oldItems )
        {
            foreach ( T item in oldItems )
            {
                // The item must already be tracked; the indexer throws KeyNotFoundException
                // otherwise.
                _Items[item] = _Items[item] - 1;
                // The handler is detached only when the last occurrence is gone.
                if ( _Items[item] == 0 )
                {
                    _Items.Remove( item );
                    PropertyChangedEventManager.RemoveHandler( item, this.ChildPropertyChanged, _PropertyName );
                }
            }
        }

        /// <summary>
        /// Reset events carry no item lists, so the whole set is rebuilt from the collection's
        /// current contents.
        /// </summary>
        private void Reset()
        {
            Clear();
            AddRange( _Collection );
        }

        private void Clear()
        {
            // ToList takes a snapshot because the loop removes keys from the dictionary.
            foreach ( var item in _Items.Keys.ToList() )
            {
                PropertyChangedEventManager.RemoveHandler( item, this.ChildPropertyChanged, _PropertyName );
                _Items.Remove( item );
            }
        }

        /// <summary>
        ///    The collection or one of its children changed... 
        /// </summary>
        protected virtual void ChildPropertyChanged( object sender, PropertyChangedEventArgs e )
        {
            // The sender is the child item, not the collection.
            _Handler?.Invoke( sender, e );
        }

        public void Dispose()
        {
            // Repeated calls do nothing.
            if ( !_Disposed )
            {
                _Disposed = true;
                Clear();
                CollectionChangedEventManager.RemoveHandler( ( INotifyCollectionChanged ) this._Collection, this.CollectionChanged );
                _Collection = null;
            }
        }
    }

    /// <summary>
    ///    Factory to create <see cref="CollectionPropertyChangedEventManager{T}"/>
    /// </summary>
    public class CollectionPropertyChangedEventManager
    {
        /// <summary>
        ///    Create an event manager instance for the provided collection, calling the provided handler
        ///    when any event is raised from collection or child within it.
        /// </summary>
        /// <param name="collection">Collection of T objects, will be monitored for additions and removals as well
        /// as for events from children that are raised.
        /// </param>
        /// <param name="handler">Handler for any events raised (from collection or child)</param>
        /// <returns>The new item
        /// </returns>
        /// <exception cref="ArgumentException">If the provided collection does not support INotifyCollectionChanged</exception>
        public static CollectionPropertyChangedEventManager<T> Create<T>( IEnumerable<T> collection, EventHandler<PropertyChangedEventArgs> handler, string propertyName = "" ) where T : INotifyPropertyChanged
        {
            return new CollectionPropertyChangedEventManager<T>( collection, handler, propertyName );
        }
    }
}
