/*
 * Draws text labels for polar chart axes over a chart. OnRender walks the Axes collection, keeps
 * axes whose Position is Radial and whose extents and intervals are valid, and sends radial axes
 * and angle axes to separate renderers. Both renderers center a circle in the control with a
 * radius of half the smaller of ActualWidth and ActualHeight. Each interval value goes through the
 * axis formatter, and the resulting text is centered on a computed point. Replacing Axes, or a
 * change notification from an observable collection assigned to it, invalidates the visual so the
 * labels are redrawn.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Media;
using ixdeMex.Framework.Core.Charting;
using ixdeMex.Framework.WPF.Styles;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    public class AxisOverlayView : System.Windows.Controls.Control
    {
        /// <summary>
        /// Registered with a change callback so every assignment is routed to OnAxesChanged, which
        /// moves the collection subscription to the new value.
        /// </summary>
        public static readonly DependencyProperty AxesProperty = DependencyProperty.Register("Axes", typeof(IEnumerable<IAxis>), typeof(AxisOverlayView), new FrameworkPropertyMetadata(default(IEnumerable<IAxis>), (d, e) => ((AxisOverlayView)d).OnAxesChanged((IEnumerable<IAxis>)e.OldValue, (IEnumerable<IAxis>)e.NewValue)));

        public IEnumerable<IAxis> Axes
        {
            get
            {
                return (IEnumerable<IAxis>)GetValue(AxesProperty);
            }
            set
            {
                SetValue(AxesProperty, value);
            }
        }

        /// <summary>
        /// Unsubscribes from the old collection before subscribing to the new one. The weak
        /// CollectionChangedEventManager is used instead of a direct += so the collection does not
        /// keep this view alive.
        /// </summary>
        protected virtual void OnAxesChanged(IEnumerable<IAxis> oldValue, IEnumerable<IAxis> newValue)
        {
            if (oldValue is System.Collections.Specialized.INotifyCollectionChanged oldNotifyCollectionChanged)
            {
                System.Collections.Specialized.CollectionChangedEventManager.RemoveHandler(oldNotifyCollectionChanged, OnAxesCollectionChanged);
            }

            InvalidateVisual();

            if (newValue is System.Collections.Specialized.INotifyCollectionChanged newNotifyCollectionChanged)
            {
                System.Collections.Specialized.CollectionChangedEventManager.AddHandler(newNotifyCollectionChanged, OnAxesCollectionChanged);
            }
        }

        /// <summary>
        /// Any change to the collection triggers a full re-render; the event arguments are not
        /// inspected.
        /// </summary>
        private void OnAxesCollectionChanged(object sender, System.Collections.Specialized.NotifyCollectionChangedEventArgs e)
        {
            InvalidateVisual();
        }

        public AxisOverlayView() : base()
        {
        }

        protected override void OnRender(DrawingContext drawingContext)
        {
            // With no Axes assigned, nothing is drawn, not even the base rendering.
            if (Axes != null)
            {
                base.OnRender(drawingContext);

                // Only axes reporting AxisPosition.Radial pass this filter, so both radial and
                // angle axes need that position to be drawn.
                foreach (var axis in Axes.Where(x => (x.Position == AxisPosition.Radial) && x.CurrentExtents.IsValid() && x.CalculatedIntervals.IsValid()))
                {
                    if (axis is IRadialAxis radialAxis)
                    {
                        RenderRadialAxis(drawingContext, radialAxis);
                    }
                    else if (axis is IAngleAxis angleAxis)
                    {
                        RenderAngleAxis(drawingContext, angleAxis);
                    }
                }
            }
        }

        private void RenderRadialAxis(DrawingContext drawingContext, IRadialAxis axis)
        {
            if (axis.ValueFormatter is object)
            {
                var DataRange = axis.CurrentExtents;
                var intervals = axis.CalculatedIntervals;
                var Center = new Point() { X = ActualWidth / 2d, Y = ActualHeight / 2d };
                var Radius = Math.Min(ActualWidth, ActualHeight) / 2.0d;

                foreach (var interval in intervals.GetIntervalValues())
                {
                    // The zero interval is skipped, so no label is drawn at the center.
                    if (interval != 0)
                    {
                        var text = axis.ValueFormatter(interval);
                        if (!string.IsNullOrEmpty(text))
                        {
                            // The label is first placed along the positive X direction; the
                            // rotation below swings it onto a diagonal.
                            var distanceFromCenter = axis.GetViewportPositionForValue(Radius, interval, true);
                            var position = new Point()
                            {
                                X = Center.X + distanceFromCenter,
                                Y = Center.Y
                            };

                            var formattedText = GetFormattedText(text);
                            position.X -= formattedText.Width / 2.0d;
                            position.Y -= formattedText.Height / 2.0d;

                            // Because WPF's Y axis points down, -45 degrees about the center turns
                            // that point toward the upper right and tilts the text with it. Pop
                            // restores the transform for the next label.
                            drawingContext.PushTransform(new RotateTransform(-45.0d, Center.X, Center.Y));
                            drawingContext.DrawText(formattedText, position);
                            drawingContext.Pop();
                        }
                    }
                }
            }
        }

        private void RenderAngleAxis(DrawingContext drawingContext, IAngleAxis axis)
        {
            if (axis.ValueFormatter is object)
            {
                var DataRange = axis.CurrentExtents;
                var intervals = axis.CalculatedIntervals;
                var Center = new Point() { X = ActualWidth / 2.0d, Y = ActualHeight / 2.0d };
                var Radius = Math.Min(ActualWidth, ActualHeight) / 2.0d;
                // The -90 offset puts 0 at the top. Interval 0 gives angle -π/2 (cos 0, sin -1),
                // so the label lands at (Center.X, Center.Y - Radius). Interval 90 gives angle 0,
                // which is the right edge at (Center.X + Radius, Center.Y).
                var startAngle = -90;

                foreach (var interval in intervals.GetIntervalValues())
                {
                    var text = axis.ValueFormatter(interval);
                    if (!string.IsNullOrEmpty(text))
                    {
                        var angle = (interval + startAngle) * Math.PI / 180.0d;
                        var vertical = Math.Sin(angle);
                        var x = Math.Cos(angle) * Radius + Center.X;
                        var y = vertical * Radius + Center.Y;

                        var position = new Point() { X = x, Y = y };
                        var formattedText = GetFormattedText(text);
                        // Subtracting half the text size centers the label on the rim point rather
                        // than hanging it from its top-left corner.
                        position.X -= formattedText.Width / 2.0d;
                        position.Y -= formattedText.Height / 2.0d;
                        drawingContext.DrawText(formattedText, position);
                    }
                }
            }
        }

        /// <summary>
        /// Uses the control's current DPI scale for glyph sizing. Font, size 10 and the
        /// ColorPalette.Neutral700 brush are fixed rather than read from the control's own font or
        /// Foreground properties.
        /// </summary>
        private FormattedText GetFormattedText(string text)
        {
            var dpiScale = VisualTreeHelper.GetDpi(this);
            var pixelsPerDip = (double)dpiScale.PixelsPerDip;

            return new FormattedText(text, System.Globalization.CultureInfo.CurrentCulture, FlowDirection.LeftToRight, new Typeface(new System.Windows.Media.FontFamily("Segoe UI"), FontStyles.Normal, FontWeights.SemiBold, FontStretches.Normal), 10, ColorPalette.Neutral700, pixelsPerDip);
        }
    }
}
