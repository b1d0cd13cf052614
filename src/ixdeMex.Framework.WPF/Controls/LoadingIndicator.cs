/*
 * Defines a loading indicator built on WorkerThreadElementContainer, whose root element is a
 * LoadingIndicatorRenderer. It exposes Foreground, Background, BorderBrush and BorderThickness
 * through Control's existing property identifiers. It marks those properties, plus Width, Height
 * and Visibility, as changes for the base class to forward. The renderer has no code of its own:
 * its look comes entirely from the default style keyed to its type.
 */
using System.Reactive.Disposables;
using System.Reactive.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;


namespace ixdeMex.Framework.WPF.Controls
{
    public class LoadingIndicator : WorkerThreadElementContainer
    {
        #region Dependency Properties

        /// <summary>
        /// AddOwner reuses Control's property identifier and default value rather than registering
        /// a new property.
        /// </summary>
        public static readonly DependencyProperty ForegroundProperty = Control.ForegroundProperty.AddOwner(typeof(LoadingIndicator));

        public static readonly DependencyProperty BackgroundProperty = Control.BackgroundProperty.AddOwner(typeof(LoadingIndicator));

        public static readonly DependencyProperty BorderBrushProperty = Control.BorderBrushProperty.AddOwner(typeof(LoadingIndicator));

        public static readonly DependencyProperty BorderThicknessProperty = Control.BorderThicknessProperty.AddOwner(typeof(LoadingIndicator));

        #endregion

        public Brush Foreground
        {
            get => (Brush)GetValue(ForegroundProperty);
            set => SetValue(ForegroundProperty, value);
        }

        public Brush Background
        {
            get => (Brush)GetValue(BackgroundProperty);
            set => SetValue(BackgroundProperty, value);
        }

        public Brush BorderBrush
        {
            get => (Brush)GetValue(BorderBrushProperty);
            set => SetValue(BorderBrushProperty, value);
        }

        public Thickness BorderThickness
        {
            get => (Thickness)GetValue(BorderThicknessProperty);
            set => SetValue(BorderThicknessProperty, value);
        }

        /// <summary>
        /// Places this indicator in the ProgressIndicatorGroup of BackgroundDispatcherGroups.
        /// </summary>
        protected override string DispatcherGroup => BackgroundDispatcherGroups.ProgressIndicatorGroup;

        /// <summary>
        /// Returns a new renderer on every call. No instance is cached here.
        /// </summary>
        protected override UIElement CreateRootUIElement()
        {
            return new LoadingIndicatorRenderer();
        }

        /// <summary>
        /// switch (true) with when guards works as an if/else chain that compares the changed
        /// property by reference. Any unlisted property is left to the base class to decide.
        /// </summary>
        protected override bool ShouldForwardPropertyChange(DependencyPropertyChangedEventArgs e)
        {
            switch (true)
            {
                case var _ when ReferenceEquals(e.Property, ForegroundProperty):
                case var _ when ReferenceEquals(e.Property, BorderThicknessProperty):
                case var _ when ReferenceEquals(e.Property, BorderBrushProperty):
                case var _ when ReferenceEquals(e.Property, BackgroundProperty):
                case var _ when ReferenceEquals(e.Property, WidthProperty):
                case var _ when ReferenceEquals(e.Property, HeightProperty):
                case var _ when ReferenceEquals(e.Property, VisibilityProperty):
                    {
                        return true;
                    }

                default:
                    {
                        return base.ShouldForwardPropertyChange(e);
                    }
            }
        }
    }

    public class LoadingIndicatorRenderer : Control
    {
        static LoadingIndicatorRenderer()
        {
            // Points WPF's theme lookup at a style keyed by this type. Without it the renderer
            // keeps Control's style key.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(LoadingIndicatorRenderer), new FrameworkPropertyMetadata(typeof(LoadingIndicatorRenderer)));
        }
    }
}
