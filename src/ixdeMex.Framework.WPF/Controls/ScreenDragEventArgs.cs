/*
 * Routed event data carrying the screen point of a drag, set at construction and read-only
 * afterwards.
 */
using System.Windows;
namespace ixdeMex.Framework.WPF.Controls
{
	public class ScreenDragEventArgs : RoutedEventArgs
	{
		private Point _ScreenPoint;

		public ScreenDragEventArgs(RoutedEvent evt, Point point) : base(evt)
		{
			_ScreenPoint = point;
		}

		public Point ScreenPoint
		{
			get
			{
				return _ScreenPoint;
			}
		}
	}
}
