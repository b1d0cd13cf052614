/*
 * Draws two lines across the control marking where the Min and Max of Range fall within the
 * Minimum to Maximum span: vertical lines for horizontal orientation, horizontal lines for
 * vertical. Every property is registered with AffectsRender, so any change re-runs OnRender.
 * OnRender maps each bound to a pixel offset along the width or height and strokes it with a
 * frozen pen built by GetPen. Nothing is drawn unless Minimum and Maximum are numbers and Range
 * reports itself valid.
 */
using ixdeMex.Framework.Core.Charting;

using System;
using System.ComponentModel;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls {
    /// <summary>
    /// Draws the boundaries of the range over a ZoomBar with same size. 
    /// </summary>
    public class ZoomBarRangeRenderer : FrameworkElement {

        #region Dependency Properties

        /// <summary>
        /// Chooses the axis: Horizontal maps values along ActualWidth, Vertical along ActualHeight.
        /// </summary>
        public static readonly DependencyProperty OrientationProperty = DependencyProperty.Register(
             "Orientation", typeof(Orientation),
             typeof(ZoomBarRangeRenderer),
             new FrameworkPropertyMetadata(Orientation.Horizontal, FrameworkPropertyMetadataOptions.AffectsRender)
        );

        public static readonly DependencyProperty FillProperty = DependencyProperty.Register(
             "Fill", typeof(Brush),
             typeof(ZoomBarRangeRenderer),
             new FrameworkPropertyMetadata(default(Brush), FrameworkPropertyMetadataOptions.AffectsRender)
        );

        public static readonly DependencyProperty StrokeProperty = DependencyProperty.Register(
             "Stroke", typeof(Brush),
             typeof(ZoomBarRangeRenderer),
             new FrameworkPropertyMetadata(default(Brush), FrameworkPropertyMetadataOptions.AffectsRender)
        );

        public static readonly DependencyProperty StrokeThicknessProperty = DependencyProperty.Register(
             "StrokeThickness", typeof(double),
             typeof(ZoomBarRangeRenderer),
             new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsRender)
        );

        /// <summary>
        /// Adds this type as an owner of ZoomBar's Minimum property with its own default and render
        /// invalidation; Maximum and Range below follow the same pattern.
        /// </summary>
        public static readonly DependencyProperty MinimumProperty = ZoomBar.MinimumProperty.AddOwner(
             typeof(ZoomBarRangeRenderer),
             new FrameworkPropertyMetadata(0.0, FrameworkPropertyMetadataOptions.AffectsRender)
        );

        public static readonly DependencyProperty MaximumProperty = ZoomBar.MaximumProperty.AddOwner(
             typeof(ZoomBarRangeRenderer),
             new FrameworkPropertyMetadata(1.0, FrameworkPropertyMetadataOptions.AffectsRender)
        );

        public static readonly DependencyProperty RangeProperty = ZoomBar.RangeProperty.AddOwner(
             typeof(ZoomBarRangeRenderer),
             new FrameworkPropertyMetadata(DataRange.Invalid, FrameworkPropertyMetadataOptions.AffectsRender)
        );

        #endregion

        public ZoomBarRangeRenderer() {

        }

        /// <summary>
        /// Returns true if control is able to render overlay
        /// </summary>
        protected bool CanRender {
            get {
                return !double.IsNaN(Minimum) && !double.IsNaN(Maximum) && Range.IsValid();
            }
        }

        [Bindable(true), Category("Common")]
        public Orientation Orientation {
            get {
                return (Orientation)GetValue(OrientationProperty);
            }
            set {
                SetValue(OrientationProperty, value);
            }
        }

        public Brush Fill {
            get {
                return (Brush)GetValue(FillProperty);
            }
            set {
                SetValue(FillProperty, value);
            }
        }

        public Brush Stroke {
            get {
                return (Brush)GetValue(StrokeProperty);
            }
            set {
                SetValue(StrokeProperty, value);
            }
        }

        public double StrokeThickness {
            get {
                return (double)GetValue(StrokeThicknessProperty);
            }
            set {
                SetValue(StrokeThicknessProperty, value);
            }
        }

        public double Minimum {
            get {
                return (double)GetValue(MinimumProperty);
            }
            set {
                SetValue(MinimumProperty, value);
            }
        }

        public double Maximum {
            get {
                return (double)GetValue(MaximumProperty);
            }
            set {
                SetValue(MaximumProperty, value);
            }
        }

        public DataRange Range {
            get {
                return (DataRange)GetValue(RangeProperty);
            }
            set {
                SetValue(RangeProperty, value);
            }
        }

        /// <summary>
        /// Draws the boundary lines of the range
        /// </summary>
        protected override void OnRender(DrawingContext drawingContext) {
            base.OnRender(drawingContext);

            if (CanRender) {
                double trackSize = Orientation == Orientation.Vertical ? ActualHeight : ActualWidth;
                double rangeSize = Maximum - Minimum;
                // Each bound becomes a fraction of the span, then a rounded pixel offset: with
                // Minimum 0, Maximum 100, Range 25 to 75 and a 200-px track, the ratios are 0.25
                // and 0.75 and the lines land at 50 and 150.
                double minimumRatio = (Range.Min - Minimum) / rangeSize;
                double maximumRatio = (Range.Max - Minimum) / rangeSize;
                double minimumPos = Math.Round(trackSize * minimumRatio);
                double maximumPos = Math.Round(trackSize * maximumRatio);

                // Ensure that coordinates stay within the bounds of the render size
                minimumPos = Math.Max(0.0, minimumPos);
                // Only the lower line is floored at 0 and only the upper one capped at trackSize,
                // so a Range starting below Minimum draws its lower line at 0 and one ending above
                // Maximum draws its upper line at the far edge.
                maximumPos = Math.Min(maximumPos, trackSize);
                // Math.Max and Math.Min return NaN when given NaN, so a NaN offset survives the
                // clamping and this check then skips both lines.
                if (!double.IsNaN(minimumPos) && !double.IsNaN(maximumPos)) {
                    Pen stroke = GetPen();

                    // Vertical orientation draws horizontal lines across the full width at the two
                    // offsets; horizontal orientation draws vertical lines over the full height.
                    if (Orientation == Orientation.Vertical) {
                        drawingContext.DrawLine(stroke, new Point(0, minimumPos), new Point(ActualWidth, minimumPos));
                        drawingContext.DrawLine(stroke, new Point(0, maximumPos), new Point(ActualWidth, maximumPos));
                    } else {
                        drawingContext.DrawLine(stroke, new Point(minimumPos, 0), new Point(minimumPos, ActualHeight));
                        drawingContext.DrawLine(stroke, new Point(maximumPos, 0), new Point(maximumPos, ActualHeight));
                    }
                }
            }
        }

        /// <summary>
        /// Creates the currently active pen
        /// </summary>
        private Pen GetPen() {
            // Returns null when there is no Stroke brush or the thickness is zero or negative;
            // that null is what OnRender passes to both DrawLine calls.
            if (Stroke != null && StrokeThickness > 0.0) {
                Pen pen = new Pen(Stroke, StrokeThickness);
                // Freezing makes the pen immutable, so WPF can use it in the render data without
                // tracking changes to it.
                pen.Freeze();
                return pen;
            }
            return null;
        }
    }

}
