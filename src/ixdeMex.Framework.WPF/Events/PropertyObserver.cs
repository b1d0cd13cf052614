/*
 * Calls per-property handlers when an INotifyPropertyChanged source raises PropertyChanged,
 * without the observer keeping the source alive. The source is held through a WeakReference. Each
 * registered property name gets one handler and one listener registration with
 * PropertyChangedEventManager, which calls back through ReceiveWeakEvent. Registering and
 * unregistering return the observer so calls can be chained, and both do nothing further once the
 * source has been collected.
 */
using ixdeMex.Framework.Core.Utilities;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Windows;

namespace ixdeMex.Framework.WPF.Events
{
    public class PropertyObserver<TPropertySource> : IWeakEventListener where TPropertySource : INotifyPropertyChanged
    {
        private readonly Dictionary<string, Action<TPropertySource>> _PropertyNameToHandlerMap;
        private readonly WeakReference _PropertySourceRef;

        /// <summary>
        /// Instantiate a new PropertyObserver  
        /// </summary>
        public PropertyObserver( TPropertySource propertySource )
        {
            if ( propertySource == null )
            {
                throw new ArgumentNullException( nameof( propertySource ) );
            }
            this._PropertySourceRef = new WeakReference( propertySource );
            this._PropertyNameToHandlerMap = new Dictionary<string, Action<TPropertySource>>();
        }

        public PropertyObserver<TPropertySource> RegisterHandler( Expression<Func<TPropertySource, object>> expression, Action<TPropertySource> handler )
        {
            if ( expression == null )
            {
                throw new ArgumentNullException( nameof( expression ) );
            }
            if ( handler == null )
            {
                throw new ArgumentNullException( nameof( handler ) );
            }

            string propertyName = PropertyHelper.ExtractPropertyName( expression, false );

            if ( string.IsNullOrEmpty( propertyName ) )
            {
                throw new ArgumentException( "Cannot be null or empty", nameof( propertyName ) );
            }

            // If the source has been collected, nothing is stored or subscribed and the call still
            // returns normally.
            TPropertySource src = this.GetPropertySource();
            if ( src != null )
            {
                // Registering a name again replaces its handler without adding a second listener,
                // so each name maps to exactly one handler and one subscription.
                bool isNewName = !this._PropertyNameToHandlerMap.ContainsKey( propertyName );
                this._PropertyNameToHandlerMap[propertyName] = handler;
                if ( isNewName )
                {
                    PropertyChangedEventManager.AddListener( src, this, propertyName );
                }
            }

            return this;
        }

        public PropertyObserver<TPropertySource> UnregisterHandler( Expression<Func<TPropertySource, object>> expression )
        {
            if ( expression == null )
            {
                throw new ArgumentNullException( nameof( expression ) );
            }

            string propertyName = PropertyHelper.ExtractPropertyName( expression, false );

            if ( string.IsNullOrEmpty( propertyName ) )
            {
                throw new ArgumentException( "Cannot be null or empty", nameof( propertyName ) );
            }

            TPropertySource src = this.GetPropertySource();
            // The listener is removed only for names already in the map, which keeps subscriptions
            // matched one-to-one with map entries.
            if ( src != null && this._PropertyNameToHandlerMap.ContainsKey( propertyName ) )
            {
                this._PropertyNameToHandlerMap.Remove( propertyName );
                PropertyChangedEventManager.RemoveListener( src, this, propertyName );
            }

            return this;
        }

        /// <summary>
        /// Retrieves the source object upon which property changes will be observed.
        /// </summary>
        private TPropertySource GetPropertySource()
        {
            try
            {
                // Target is null once the source is collected. The catch returns default if the
                // cast fails, for example when unboxing null because TPropertySource is a value
                // type.
                return ( TPropertySource ) this._PropertySourceRef.Target;
            }
            catch
            {
                return default;
            }
        }

        bool IWeakEventListener.ReceiveWeakEvent( Type managerType, object sender, EventArgs e )
        {
            if ( managerType == typeof( PropertyChangedEventManager ) )
            {
                string propertyName = ( ( PropertyChangedEventArgs ) e ).PropertyName;
                TPropertySource src = ( TPropertySource ) sender;

                // A null or empty property name means any property may have changed, so every
                // handler runs. The handlers are copied to an array first so a handler that
                // registers or unregisters cannot disturb the enumeration.
                if ( string.IsNullOrEmpty( propertyName ) )
                {
                    Action<TPropertySource>[] handlers = this._PropertyNameToHandlerMap.Values.ToArray();
                    foreach ( var action in handlers )
                    {
                        action( src );
                    }
                    return true;
                }

                if ( this._PropertyNameToHandlerMap.TryGetValue( propertyName, out Action<TPropertySource> handler ) )
                {
                    handler( src );
                    return true;
                }
            }

            // False is returned for other managers and for property names with no handler.
            return false;
        }
    }
}
