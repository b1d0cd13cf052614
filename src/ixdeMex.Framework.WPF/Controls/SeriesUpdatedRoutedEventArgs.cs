/*
 * Routed event arguments telling which SeriesAction happened to a series; the action is fixed at
 * construction and read-only afterwards.
 */
using ixdeMex.Framework.WPF.Annotation;
using System;
using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    public class SeriesUpdatedRoutedEventArgs : RoutedEventArgs
    {
        private SeriesAction _Action;

        public SeriesUpdatedRoutedEventArgs(RoutedEvent routedEvent, SeriesAction action) : base(routedEvent)
        {
            _Action = action;
        }

        public SeriesAction Action
        {
            get { return _Action; }
        }
    }
}
