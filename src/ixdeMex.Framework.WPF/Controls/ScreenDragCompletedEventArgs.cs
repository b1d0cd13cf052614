/*
 * Routed event data for the end of a screen drag: the screen point plus a flag, fixed at
 * construction, saying whether the drag completed.
 */
using System.Windows;
namespace ixdeMex.Framework.WPF.Controls
{
	public class ScreenDragCompletedEventArgs : ScreenDragEventArgs
	{
		private bool _IsCompleted;

		public ScreenDragCompletedEventArgs(RoutedEvent evt, Point point, bool isCompleted) : base(evt, point)
		{
			_IsCompleted = isCompleted;
		}

		public bool IsCompleted
		{
			get
			{
				return _IsCompleted;
			}
		}
	}
}
