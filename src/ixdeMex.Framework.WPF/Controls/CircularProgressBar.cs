/*
 * Shows a circular progress indicator through a WorkerThreadElementContainer. The
 * CreateRootUIElement override supplies a CircularProgressBarRenderer, and
 * ShouldForwardPropertyChange marks which changes on the container concern that renderer. All five
 * forwarded properties are ones the renderer also owns: Foreground and IsIndeterminate through its
 * ProgressBar base, Width and Height through FrameworkElement, and Thickness through the AddOwner
 * call in the renderer's static constructor. The same identifier is therefore valid on both
 * objects. The renderer's look comes from a default style keyed to its own type.
 */
using System.Windows;
using System.Windows.Media;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class CircularProgressBar : WorkerThreadElementContainer
    {
        #region Constructor

        public CircularProgressBar()
        {
            // Hit testing is off, so mouse input passes through the indicator to whatever lies
            // beneath it.
            this.IsHitTestVisible = false;
        }

        #endregion

        #region Properties

        protected override string DispatcherGroup => BackgroundDispatcherGroups.ProgressIndicatorGroup;

        #region Appearance

        public static readonly DependencyProperty ForegroundProperty =
            Control.ForegroundProperty.AddOwner(typeof(CircularProgressBar));

        public Brush Foreground
        {
            get { return (Brush)GetValue(ForegroundProperty); }
            set { SetValue(ForegroundProperty, value); }
        }

        /// <summary>
        /// Registered without metadata, so Thickness defaults to 0.0 until it is set.
        /// </summary>
        public static readonly DependencyProperty ThicknessProperty =
            DependencyProperty.Register("Thickness", typeof(double), typeof(CircularProgressBar));

        public double Thickness
        {
            get { return (double)GetValue(ThicknessProperty); }
            set { SetValue(ThicknessProperty, value); }
        }

        #endregion

        #region IsIndeterminate

        public static readonly DependencyProperty IsIndeterminateProperty =
            ProgressBar.IsIndeterminateProperty.AddOwner(typeof(CircularProgressBar));

        public bool IsIndeterminate
        {
            get { return (bool)GetValue(IsIndeterminateProperty); }
            set { SetValue(IsIndeterminateProperty, value); }
        }

        #endregion

        #endregion

        #region CreateRootElement

        protected override UIElement CreateRootUIElement() => new CircularProgressBarRenderer();

        protected override bool ShouldForwardPropertyChange(DependencyPropertyChangedEventArgs e)
        {
            // These five properties are shared with the renderer; any other property falls back to
            // the base class decision.
            if (e.Property == ForegroundProperty ||
                e.Property == ThicknessProperty ||
                e.Property == IsIndeterminateProperty ||
                e.Property == WidthProperty ||
                e.Property == HeightProperty)
                return true;

            return base.ShouldForwardPropertyChange(e);
        }

        #endregion
    }

    public class CircularProgressBarRenderer : ProgressBar
    {
        #region Constructor

        public CircularProgressBarRenderer()
            : base()
        {
        }

        static CircularProgressBarRenderer()
        {
            // Adding the renderer as an owner of CircularProgressBar.ThicknessProperty keeps one
            // identifier for both types, so a Thickness change on the container names a property
            // the renderer also has.
            ThicknessProperty =
                CircularProgressBar.ThicknessProperty.AddOwner(typeof(CircularProgressBarRenderer));

            DefaultStyleKeyProperty.OverrideMetadata(typeof(CircularProgressBarRenderer), new FrameworkPropertyMetadata(typeof(CircularProgressBarRenderer)));
        }

        #endregion

        #region Appearance

        public static readonly DependencyProperty ThicknessProperty;

        public double Thickness
        {
            get { return (double)GetValue(ThicknessProperty); }
            set { SetValue(ThicknessProperty, value); }
        }

        #endregion
    }
}
