using System.Windows;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls.Primitives
{
    /// <summary>
    /// The borderless, click-through window that shows a drag preview beside the mouse pointer
    /// (DragBehavior, SliderThumb).
    /// </summary>
    public class DragWindow : System.Windows.Window
    {
        public DragWindow()
        {
            WindowStyle = WindowStyle.None;
            AllowsTransparency = true;
            Background = System.Windows.Media.Brushes.Transparent;
            ShowInTaskbar = false;
            ShowActivated = false;
            Topmost = true;
            IsHitTestVisible = false;
            Focusable = false;
            SizeToContent = SizeToContent.WidthAndHeight;
        }

        /// <summary>
        /// Moves the window's top left corner to a screen point in device-independent units.
        /// </summary>
        public void UpdatePosition(Point position)
        {
            Left = position.X;
            Top = position.Y;
        }

        /// <summary>
        /// The mouse pointer's screen position, turned from device pixels into device-independent
        /// units by the given transform (a CompositionTarget's TransformFromDevice).
        /// </summary>
        public static Point GetMouseScreenPosition(Matrix transform)
        {
            var position = System.Windows.Forms.Control.MousePosition;
            return transform.Transform(new Point(position.X, position.Y));
        }
    }
}
