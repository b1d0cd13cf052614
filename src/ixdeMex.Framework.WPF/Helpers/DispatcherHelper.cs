/*
 * Runs delegates on the dispatcher of the current WPF Application, and does nothing at all when
 * there is no such application.
 */
using System;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Threading;

namespace ixdeMex.Framework.WPF.Helpers
{
    public sealed class DispatcherHelper
    {
        public DispatcherHelper()
        { }

        public static Dispatcher GetDispatcher()
        {
            // Application.Current is null when no WPF Application has been created, so every
            // caller must handle a null result.
            return Application.Current?.Dispatcher;
        }

        public static void BeginInvoke( Delegate method, DispatcherPriority priority, params object[] args )
        {
            var dispatcher = GetDispatcher();

            dispatcher?.BeginInvoke( method, priority, args );
        }

        public static void Invoke( Delegate method, DispatcherPriority priority, params object[] args )
        {
            var dispatcher = GetDispatcher();

            dispatcher?.Invoke( method, priority, args );
        }

        /// <summary>
        /// Runs method inline when already on the dispatcher thread, ignoring priority and type.
        /// Otherwise Invoke blocks until method has run, while BeginInvoke queues it and returns at
        /// once.
        /// </summary>
        public static void EnsureUIThread( Action method, DispatcherPriority priority = DispatcherPriority.DataBind, InvokeType type = InvokeType.BeginInvoke )
        {
            var dispatcher = GetDispatcher();
            if ( dispatcher != null )
            {
                if ( dispatcher.CheckAccess() )
                {
                    method();
                }
                else
                {
                    if ( type == InvokeType.Invoke )
                    {
                        dispatcher.Invoke( priority, method );

                    }
                    else
                    {
                        dispatcher.BeginInvoke( priority, method );
                    }
                }
            }
        }
    }
}
