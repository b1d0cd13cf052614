/*
 * Lets a ToolTip choose one of a few fixed placements through an attached property: changing the
 * value installs the matching CustomPopupPlacementCallback on the tooltip. Each callback returns
 * one position relative to the target's top-left corner and ignores the offset argument. WPF only
 * calls such a callback when the tooltip's Placement is Custom, which this class does not set.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;

namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Behavior class that allows to set the tooltips positions.
    /// </summary>
    public sealed class ToolTipPlacementBehavior
    {
        /// <summary>
        /// The default is None and the callback only runs on a change, so a tooltip that never sets
        /// this property keeps whatever placement callback it already had.
        /// </summary>
        public static readonly DependencyProperty PlacementProperty = DependencyProperty.RegisterAttached("Placement",
                                                                                                           typeof(Placement),
                                                                                                           typeof(ToolTipPlacementBehavior),
                                                                                                           new FrameworkPropertyMetadata(Placement.None, OnPlacementChanged));

        public enum Placement
        {
            None,
            BottomCenter,
            BottomLeft,
            BottomRight
        }
      
        public static Placement GetPlacement(DependencyObject d)
        {
            return (Placement)d.GetValue(PlacementProperty);
        }

        public static void SetPlacement(DependencyObject d, Placement value)
        {
            d.SetValue(PlacementProperty, value);
        }

        /// <summary>
        /// A value set on anything other than a ToolTip is stored but has no effect.
        /// </summary>
        private static void OnPlacementChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var t = d as ToolTip;
            if (t != null)
            {
                var p = (Placement)e.NewValue;
                SetCustomPopupPlacement(t, p);
            }
        }

        private static void SetCustomPopupPlacement(ToolTip t, Placement p)
        {
            // There is no default branch, so a value outside the four named members leaves the
            // current callback in place.
            switch (p)
            {
                case Placement.None:
                    t.CustomPopupPlacementCallback = new CustomPopupPlacementCallback(NonePopupPlacement);
                    break;
                case Placement.BottomCenter:
                    t.CustomPopupPlacementCallback = new CustomPopupPlacementCallback(BottomCenterPopupPlacement);
                    break;
                case Placement.BottomLeft:
                    t.CustomPopupPlacementCallback = new CustomPopupPlacementCallback(BottomLeftPopupPlacement);
                    break;
                case Placement.BottomRight:
                    t.CustomPopupPlacementCallback = new CustomPopupPlacementCallback(BottomRightPopupPlacement);
                    break;
            }
        }
         /// <summary>
         /// Puts the tooltip's top-left corner on the target's top-left corner, so the tooltip
         /// overlaps the target.
         /// </summary>
         private static CustomPopupPlacement[] NonePopupPlacement(Size popupSize, Size targetSize, Point offset)
        {
            var x = 0.0;
            var y = 0.0;
            return new[]
            {
                new CustomPopupPlacement(new Point(x, y), PopupPrimaryAxis.Horizontal)
            };
        }
        private static CustomPopupPlacement[] BottomCenterPopupPlacement(Size popupSize, Size targetSize, Point offset)
        {
            // Centres the popup under the target: a popup 100 wide and a target 60 wide give x =
            // -50 + 30 = -20, so the popup overhangs 20 units on each side.
            var x = -(popupSize.Width / 2) + (targetSize.Width / 2);
            // Setting y to the target height puts the popup's top edge at the target's bottom
            // edge.
            var y = targetSize.Height;
            return new[]
            {
                new CustomPopupPlacement(new Point(x, y), PopupPrimaryAxis.Horizontal),
            };
        }

        private static CustomPopupPlacement[] BottomLeftPopupPlacement(Size popupSize, Size targetSize, Point offset)
        {
            // Aligns the left edges, directly below the target.
            var x = 0.0;
            var y = targetSize.Height;
            return new[]
            {
                new CustomPopupPlacement(new Point(x, y), PopupPrimaryAxis.Horizontal),
            };
        }

        private static CustomPopupPlacement[] BottomRightPopupPlacement(Size popupSize, Size targetSize, Point offset)
        {
            // Aligns the right edges: a target 60 wide and a popup 100 wide give x = -40, so the
            // popup extends 40 units past the target's left edge.
            var x = targetSize.Width - popupSize.Width;
            var y = targetSize.Height;
            return new[]
            {
                new CustomPopupPlacement(new Point(x, y), PopupPrimaryAxis.Horizontal),
            };
        }
    }
}
