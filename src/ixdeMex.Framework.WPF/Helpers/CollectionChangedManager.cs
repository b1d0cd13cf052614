/*
 * Moves a weak CollectionChanged subscription from an old value to a new one, and routes both the
 * swap and later collection changes through RaiseOnUpdated.
 */
using System;
using System.Collections.Specialized;
using System.Windows;


namespace ixdeMex.Framework.WPF.Helpers
{

    public class CollectionChangedManager<T>
    {
        public CollectionChangedManager()
        {

        }

        /// <summary>
        /// The old value is unsubscribed before the new one is subscribed. Values that are null or
        /// not INotifyCollectionChanged are skipped.
        /// </summary>
        public void Update( T oldValue, T newValue )
        {
            if ( oldValue is INotifyCollectionChanged )
            {
                var observable = oldValue as INotifyCollectionChanged;
                CollectionChangedEventManager.RemoveHandler( observable, new EventHandler<NotifyCollectionChangedEventArgs>( this.OnINotifyCollectionChanged ) );
            }

            // Update values
            RaiseOnUpdated( newValue );

            if ( newValue is INotifyCollectionChanged )
            {
                var observable = newValue as INotifyCollectionChanged;
                CollectionChangedEventManager.AddHandler( observable, new EventHandler<NotifyCollectionChangedEventArgs>( this.OnINotifyCollectionChanged ) );
            }

        }


        void OnINotifyCollectionChanged( object sender, NotifyCollectionChangedEventArgs e )
        {
            // sender is the collection that raised the event, cast back to T.
            T target = ( T ) sender;
            RaiseOnUpdated( target );
        }

        void RaiseOnUpdated( T target )
        {
        }
    }
}
