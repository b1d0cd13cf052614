/*
 * A borderless, topmost, transparent window that floats near the mouse and takes no focus or hit
 * tests. Once the native handle exists, it adds WS_EX_TRANSPARENT to the extended window style
 * through user32, so mouse messages pass to whatever lies beneath. SetToMousePosition reads the
 * cursor in device pixels, converts it to WPF units through the composition target of the visual
 * given to the constructor, then places the window at an offset from it. If that visual is not in
 * a presentation source, the window is left where it was.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Media;
using Point = System.Windows.Point;

namespace ixdeMex.Framework.WPF.Controls;

public class SeriesToolTip : Window
{
    public const int WS_EX_TRANSPARENT = 0x00000020;
    public const int GWL_EXSTYLE = -20;

    private readonly Visual _Target;

    [DllImport("user32.dll")]
    public static extern int GetWindowLong(IntPtr hwnd, int index);

    [DllImport("user32.dll")]
    public static extern int SetWindowLong(IntPtr hwnd, int index, int newStyle);

    static SeriesToolTip()
    {
        DefaultStyleKeyProperty.OverrideMetadata(typeof(SeriesToolTip), new FrameworkPropertyMetadata(typeof(SeriesToolTip)));
    }

    public SeriesToolTip(Visual target)
    {
        if (target is null)
        {
            throw new ArgumentNullException(nameof(target));
        }

        _Target = target;

        ShowInTaskbar = false;
        Topmost = true;
        IsHitTestVisible = false;
        AllowsTransparency = true;
        WindowStyle = WindowStyle.None;
        SizeToContent = SizeToContent.WidthAndHeight;
        WindowStartupLocation = WindowStartupLocation.Manual;
        AllowsTransparency = true;
        Focusable = false;
    }

    protected override void OnSourceInitialized(EventArgs e)
    {
        base.OnSourceInitialized(e);

        // OnSourceInitialized is the first point where the window handle exists, so the native
        // style cannot be changed earlier.
        var hwnd = new System.Windows.Interop.WindowInteropHelper(this).Handle;
        var exStyle = GetWindowLong(hwnd, GWL_EXSTYLE);
        // OR-ing keeps the existing extended styles and adds only the transparent bit.
        SetWindowLong(hwnd, GWL_EXSTYLE, exStyle | WS_EX_TRANSPARENT);
    }

    public void SetToMousePosition(double xOffset = 5, double yOffset = 5)
    {
        var position = GetMouseScreenPosition();
        if (position.HasValue)
        {
            // With the cursor at (100, 200) in WPF units and default offsets, the top-left corner
            // lands at (105, 205).
            Left = position.Value.X + xOffset;
            Top = position.Value.Y + yOffset;
        }
    }

    private Point? GetMouseScreenPosition()
    {
        var target = PresentationSource.FromVisual(_Target)?.CompositionTarget;
        if (target is null)
        {
            return null;
        }


        // The mouse coordinates are in screen dots, not WPF units.
        // Need to use TransformFromDevice from the CompositionTarget.
        var position = System.Windows.Forms.Control.MousePosition;
        var point = new Point(position.X, position.Y);
        // On a display scaled to 150%, a device point of (300, 150) becomes (200, 100) in WPF
        // units.
        return target.TransformFromDevice.Transform(point);
    }
}
