/*
 * Static WPF helpers for layout and input. They look up the DPI and round layout values to it,
 * test hit bounds and drag distance, render an element to a bitmap or brush, copy bindings onto a
 * new source, and list an object's dependency and attached properties. The DPI values are read
 * once through reflection on SystemParameters and cached in static fields. The X and Y rounding
 * helpers pass them to RoundLayoutValue as a scale factor. CreateBrushFromElement builds on
 * CreateImageFromElement, and CloneBinding calls itself for the child bindings of multi and
 * priority bindings.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using Microsoft.VisualBasic.CompilerServices;
using ixdeMex.Framework.Core.Utilities;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    public sealed class ControlHelper
    {
        /// <summary>
        /// -1 means not yet read; the property getters replace it with the reflected value on first
        /// access and return the cached field after that.
        /// </summary>
        private static int _DpiX = -1;
        private static int _DpiY = -1;

        private ControlHelper()
        {
        }

        /// <summary>
        /// Reads the non-public static SystemParameters property DpiX by reflection and converts it
        /// with the Visual Basic Conversions helper; later calls skip the reflection and return the
        /// cached value.
        /// </summary>
        public static int DpiX
        {
            get
            {
                if (_DpiX == -1)
                    _DpiX = Conversions.ToInteger(typeof(SystemParameters).GetProperty("DpiX", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).GetValue(null, null));
                return _DpiX;
            }
        }

        /// <summary>
        /// Reads the non-public static property named Dpi, not DpiX, and caches it in _DpiY the
        /// same way.
        /// </summary>
        public static int DpiY
        {
            get
            {
                if (_DpiY == -1)
                    _DpiY = Conversions.ToInteger(typeof(SystemParameters).GetProperty("Dpi", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Static).GetValue(null, null));
                return _DpiY;
            }
        }

        /// <summary>
        /// Bounds come from ActualWidth/ActualHeight and are inclusive, so pnt must be relative to
        /// element; with width 100, X = 100 counts as inside and X = 100.1 does not. The
        /// non-short-circuit &amp; evaluates all four tests.
        /// </summary>
        public static bool IsMouseWithin(FrameworkElement element, Point pnt)
        {
            return (pnt.X <= element.ActualWidth) & (pnt.Y <= element.ActualHeight) & (pnt.X >= 0.0) & (pnt.Y >= 0.0);
        }

        /// <summary>
        /// Multiplies the 96 DPI baseline by the main window's device transform scale, so a scale
        /// of 1.5 gives (144, 144); the main window must already have a presentation source for the
        /// transform to exist.
        /// </summary>
        public static Point GetScreenDPI()
        {
            System.Windows.Media.Matrix m = PresentationSource.FromVisual(Application.Current.MainWindow).CompositionTarget.TransformToDevice;
            double ScaleUnitToDevicePixelsX = m.M11;
            double ScaleUnitToDevicePixelsY = m.M22;

            double dpiX = 96.0;
            double dpiY = 96.0;

            // Because the test uses ||, both axes are scaled when either factor is positive; only
            // when both are zero or negative is the 96 baseline returned.
            if (ScaleUnitToDevicePixelsX > 0.0 || ScaleUnitToDevicePixelsY > 0.0)
            {
                dpiX *= ScaleUnitToDevicePixelsX;
                dpiY *= ScaleUnitToDevicePixelsY;
            }

            return new Point(dpiX, dpiY);
        }

        /// <summary>
        /// Builds a new binding of the same kind with the listed settings copied and source as the
        /// data source; converters and validation rules are shared by reference, not copied.
        /// </summary>
        public static System.Windows.Data.BindingBase CloneBinding(System.Windows.Data.BindingBase bindingBase, object source)
        {
            switch (bindingBase)
            {
                case System.Windows.Data.Binding t:
                    {
                        var c = new System.Windows.Data.Binding();
                        c.Source = source;
                        c.AsyncState = t.AsyncState;
                        c.BindingGroupName = t.BindingGroupName;
                        c.BindsDirectlyToSource = t.BindsDirectlyToSource;
                        c.Converter = t.Converter;
                        c.ConverterCulture = t.ConverterCulture;
                        c.ConverterParameter = t.ConverterParameter;
                        c.FallbackValue = t.FallbackValue;
                        c.IsAsync = t.IsAsync;
                        c.Mode = t.Mode;
                        c.NotifyOnSourceUpdated = t.NotifyOnSourceUpdated;
                        c.NotifyOnTargetUpdated = t.NotifyOnTargetUpdated;
                        c.NotifyOnValidationError = t.NotifyOnValidationError;
                        c.Path = t.Path;
                        c.StringFormat = t.StringFormat;
                        c.TargetNullValue = t.TargetNullValue;
                        c.UpdateSourceExceptionFilter = t.UpdateSourceExceptionFilter;
                        c.UpdateSourceTrigger = t.UpdateSourceTrigger;
                        c.ValidatesOnDataErrors = t.ValidatesOnDataErrors;
                        c.ValidatesOnExceptions = t.ValidatesOnExceptions;
                        c.XPath = t.XPath;
                        foreach (var item in t.ValidationRules)
                            c.ValidationRules.Add(item);
                        return c;
                    }

                case System.Windows.Data.MultiBinding m:
                    {
                        var c = new System.Windows.Data.MultiBinding();
                        c.BindingGroupName = m.BindingGroupName;
                        c.Converter = m.Converter;
                        c.ConverterCulture = m.ConverterCulture;
                        c.ConverterParameter = m.ConverterParameter;
                        c.FallbackValue = m.FallbackValue;
                        c.Mode = m.Mode;
                        c.NotifyOnSourceUpdated = m.NotifyOnSourceUpdated;
                        c.NotifyOnTargetUpdated = m.NotifyOnTargetUpdated;
                        c.NotifyOnValidationError = m.NotifyOnValidationError;
                        c.StringFormat = m.StringFormat;
                        c.TargetNullValue = m.TargetNullValue;
                        c.UpdateSourceExceptionFilter = m.UpdateSourceExceptionFilter;
                        c.UpdateSourceTrigger = m.UpdateSourceTrigger;
                        c.ValidatesOnDataErrors = m.ValidatesOnDataErrors;
                        c.ValidatesOnExceptions = m.ValidatesOnExceptions;
                        foreach (var item in m.ValidationRules)
                            c.ValidationRules.Add(item);
                        // Each child is cloned recursively, so every inner Binding receives
                        // source, while the MultiBinding itself carries no Source.
                        foreach (var item in m.Bindings)
                            c.Bindings.Add(CloneBinding(item, source));
                        return c;
                    }

                case System.Windows.Data.PriorityBinding p:
                    {
                        var c = new System.Windows.Data.PriorityBinding();
                        c.BindingGroupName = p.BindingGroupName;
                        c.FallbackValue = p.FallbackValue;
                        c.StringFormat = p.StringFormat;
                        c.TargetNullValue = p.TargetNullValue;
                        foreach (var item in p.Bindings)
                            c.Bindings.Add(CloneBinding(item, source));
                        return c;
                    }

                default:
                    {
                        // Any other BindingBase subclass is rejected, and so is null, since type
                        // patterns never match null.
                        throw new NotSupportedException("Failed to clone binding");
                    }
            }
        }

        public static System.Windows.Media.Imaging.BitmapSource CreateImageFromElement(FrameworkElement element)
        {
            // The pixel size is the rounded actual size, so the element must already be measured
            // and arranged; Math.Round rounds halves to even, so 100.5 x 50.6 yields a 100 x 51
            // bitmap rendered at 96 DPI.
            var bmp = new System.Windows.Media.Imaging.RenderTargetBitmap((int)Math.Round(element.ActualWidth), (int)Math.Round(element.ActualHeight), 96d, 96d, System.Windows.Media.PixelFormats.Pbgra32);
            bmp.Render(element);
            return bmp;
        }

        public static System.Windows.Media.Brush CreateBrushFromElement(FrameworkElement element)
        {
            var bmp = CreateImageFromElement(element);
            var brush = new System.Windows.Media.ImageBrush(bmp);
            // Freezing makes the brush unmodifiable and usable from other threads; it is a
            // snapshot, so later changes to element do not appear in it.
            brush.Freeze();
            return brush;
        }

        /// <summary>
        /// A move counts as a drag only when it strictly exceeds the system minimum on at least one
        /// axis; with a minimum of 4, a 4-pixel move is not a drag and a 5-pixel move is.
        /// </summary>
        public static bool IsDragGesture(Point startPoint, Point currentPoint)
        {
            bool hasDragged = Math.Abs(currentPoint.X - startPoint.X) > SystemParameters.MinimumHorizontalDragDistance;
            hasDragged |= Math.Abs(currentPoint.Y - startPoint.Y) > SystemParameters.MinimumVerticalDragDistance;

            return hasDragged;
        }

        public static double RoundLayoutValue(double value, double dpiScale)
        {
            double newValue;

            // If DPI == 1, don't use DPI-aware rounding.
            if (!MathHelper.AreClose(dpiScale, 1.0))
            {
                // Scaling to device pixels, rounding and scaling back snaps the value to the
                // device pixel grid: at scale 1.5, 10.3 becomes 15.45, rounds to 15 and returns
                // 10. A scale of 0 gives 0/0 = NaN, which the check below turns back into the
                // original value.
                newValue = Math.Round(value * dpiScale) / dpiScale;
                // If rounding produces a value unacceptable to layout (NaN, Infinity or MaxValue), use the original value.
                if (double.IsNaN(newValue) ||
                    double.IsInfinity(newValue) ||
                    MathHelper.AreClose(newValue, double.MaxValue))
                {
                    newValue = value;
                }
            }
            else
            {
                newValue = Math.Round(value);
            }

            return newValue;
        }

        public static double RoundXLayoutValue(double value)
        {
            // A DpiX of 144 gives a scale of 1.5; at 96 the scale is 1 and the value is simply
            // rounded.
            return RoundLayoutValue(value, DpiX / 96.0);
        }

        public static double RoundYLayoutValue(double value)
        {
            // Uses the separately cached DpiY reading, so vertical values can round differently
            // from horizontal ones.
            return RoundLayoutValue(value, DpiY / 96.0);
        }

        /// <summary>
        /// A lazy iterator over the dependency properties that the markup object reports for
        /// element, skipping entries that have none; a null element, or no markup object, yields an
        /// empty sequence.
        /// </summary>
        public static IEnumerable<DependencyProperty> EnumerateDependencyProperties(object element)
        {
            if (element is null)
                yield break;

            var obj = System.Windows.Markup.Primitives.MarkupWriter.GetMarkupObjectFor(element);
            if (obj is null)
                yield break;

            foreach (var item in obj.Properties)
            {
                if (item.DependencyProperty is null)
                    continue;

                yield return item.DependencyProperty;
            }
        }

        /// <summary>
        /// Walks the same markup properties as EnumerateDependencyProperties but keeps only the
        /// entries whose IsAttached flag is set.
        /// </summary>
        public static IEnumerable<DependencyProperty> EnumerateAttachedProperties(object element)
        {
            if (element is null)
                yield break;

            var obj = System.Windows.Markup.Primitives.MarkupWriter.GetMarkupObjectFor(element);
            if (obj is null)
                yield break;

            foreach (var item in obj.Properties)
            {
                if (!item.IsAttached)
                    continue;

                yield return item.DependencyProperty;
            }
        }
    }
}
