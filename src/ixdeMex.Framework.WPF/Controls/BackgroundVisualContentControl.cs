/*
 * Publishes a VisualBrush that paints the part of another visual lying directly behind this
 * control. Setting BackgroundVisual builds the brush, first waiting for a framework element that
 * has not loaded yet. The brush is exposed through the read-only BackgroundVisualBrush property.
 * After every layout pass the brush's viewbox is moved to this control's current offset and size
 * inside the target, so the painted region follows the control as it moves or resizes.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    public class BackgroundVisualContentControl : ContentControl
    {
        #region Dependency Properties

        public static DependencyProperty BackgroundVisualProperty = DependencyProperty.Register("BackgroundVisual", typeof(Visual), typeof(BackgroundVisualContentControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback((d, e) => ((BackgroundVisualContentControl)d).UpdateBackgroundVisualBrush())));

        /// <summary>
        /// Read-only to callers; only UpdateBackgroundVisualBrush writes it, through this private
        /// key.
        /// </summary>
        private static DependencyPropertyKey BackgroundVisualBrushPropertyKey = DependencyProperty.RegisterReadOnly("BackgroundVisualBrush", typeof(VisualBrush), typeof(BackgroundVisualContentControl), new FrameworkPropertyMetadata(null));
        public static DependencyProperty BackgroundVisualBrushProperty = BackgroundVisualContentControl.BackgroundVisualBrushPropertyKey.DependencyProperty;

        public BackgroundVisualContentControl()
        {
            LayoutUpdated += OnLayoutUpdated;
        }

        public static readonly DependencyProperty RadiusProperty = DependencyProperty.Register(nameof(Radius), typeof(double), typeof(BackgroundVisualContentControl), new FrameworkPropertyMetadata(0.0));

        static BackgroundVisualContentControl()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(BackgroundVisualContentControl), new FrameworkPropertyMetadata(typeof(BackgroundVisualContentControl)));
        }

        public Visual BackgroundVisual
        {
            get
            {
                return (Visual)GetValue(BackgroundVisualProperty);
            }
            set
            {
                SetValue(BackgroundVisualProperty, value);
            }
        }

        public VisualBrush BackgroundVisualBrush
        {
            get
            {
                return (VisualBrush)GetValue(BackgroundVisualBrushProperty);
            }
            private set
            {
                SetValue(BackgroundVisualBrushPropertyKey, value);
            }
        }
        
        public double Radius
        {
            get
            {
                return (double)GetValue(RadiusProperty);
            }
            set
            {
                SetValue(RadiusProperty, value);
            }
        }
        #endregion
        /// <summary>
        /// Declared async void so the property callback can await loading. BackgroundVisual is read
        /// again after the await, so the brush uses whatever value is current at that point.
        /// Setting the property to null clears the brush.
        /// </summary>
        private async void UpdateBackgroundVisualBrush()
        {
            if (BackgroundVisual == null)
            {
                BackgroundVisualBrush = null;
                return;
            }
            // Takes care of elements that their parents need to init their children.
            // E.g ItemsControl that their Visual is ItemsPresenter
            if (BackgroundVisual is FrameworkElement visual && !visual.IsLoaded)
            {
                await visual.OnLoadedAsync();
            }

            // Stretch.None with absolute viewbox units maps target pixels one to one, so the brush
            // shows the target region unscaled.
            var brush = new VisualBrush(BackgroundVisual) { Stretch = Stretch.None, ViewboxUnits = BrushMappingMode.Absolute };

            if (BackgroundVisual is UIElement visualElement)
            {
                brush.Viewbox = GetTargetViewbox(visualElement);
            }

            BackgroundVisualBrush = brush;
        }

        /// <summary>
        /// LayoutUpdated fires after layout passes in the tree, keeping the viewbox aligned when
        /// this control or the target moves. A brush whose visual is not a UIElement never had a
        /// viewbox set, and this handler skips it.
        /// </summary>
        private void OnLayoutUpdated(object sender, EventArgs e)
        {
            if (BackgroundVisualBrush != null && BackgroundVisualBrush.Visual is UIElement)
            {
                var targetVisual = (UIElement)BackgroundVisualBrush.Visual;
                BackgroundVisualBrush.Viewbox = GetTargetViewbox(targetVisual);
            }
        }

        /// <summary>
        /// Translates this control's top-left corner into the target's coordinates and pairs it
        /// with this control's actual size. A control at 40,20 inside the target that is 100 wide
        /// and 30 high gives the rectangle (40, 20, 100, 30).
        /// </summary>
        private Rect GetTargetViewbox(UIElement target)
        {
            Point d = TranslatePoint(new Point(0, 0), target);
            return new Rect(d.X, d.Y, ActualWidth, ActualHeight);
        }
    }
}
