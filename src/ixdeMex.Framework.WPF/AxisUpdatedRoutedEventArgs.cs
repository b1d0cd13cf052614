/*
 * Routed event data telling which axis aspect changed; AnnotationsPresenter redraws only for
 * CurrentExtents.
 */
using System;using System.Windows;namespace ixdeMex.Framework.WPF.Controls
{
	public class AxisUpdatedRoutedEventArgs : RoutedEventArgs
	{
		private readonly AxisAction _Action;
		
		public AxisUpdatedRoutedEventArgs(RoutedEvent routedEvent, AxisAction action) : base(routedEvent)
		{
			_Action = action;
		}

		public AxisAction Action
		{
			get
			{
				return _Action;
			}
		}
	}
}
