/*
 * Lets a context menu show the part of its window's content that sits behind it as a read-only
 * brush, which a style can use as the menu background. When the menu opens with
 * UseParentBackground true, it finds the offset between the window content's screen origin and its
 * own, then builds a VisualBrush that views the content through a rectangle of the menu's size.
 * Closing the menu clears the brush again.
 */
using ixdeMex.Framework.WPF;
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;



namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// a context menu class. Can have a background from behind based on its parent.
    /// </summary>
    public class ContextMenu : System.Windows.Controls.ContextMenu
    {
        /// <summary>
        /// Depedency Property for UseParentBackground.
        /// </summary>
        public static readonly DependencyProperty UseParentBackgroundProperty =
            DependencyProperty.Register(nameof(UseParentBackground),
                                        typeof(bool), typeof(ContextMenu),
                                        new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Only code holding this key can write ParentBackground, so outside callers get a
        /// read-only property.
        /// </summary>
        private static DependencyPropertyKey ParentBackgroundPropertyKey =
            DependencyProperty.RegisterReadOnly(nameof(ParentBackground),
                                                typeof(Brush), typeof(ContextMenu),
                                                new FrameworkPropertyMetadata(null));

        /// <summary>
        /// Dependency Property for ParentBackground.
        /// </summary>
        public static DependencyProperty ParentBackgroundProperty =
            ParentBackgroundPropertyKey.DependencyProperty;

        public ContextMenu() : base()
        {
        }

        static ContextMenu()
        {
            // Makes WPF look up a default style keyed on this type rather than the base
            // ContextMenu style.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ContextMenu),
                                                                      new FrameworkPropertyMetadata(typeof(ContextMenu)));
        }

        public bool UseParentBackground { get => System.Convert.ToBoolean(GetValue(UseParentBackgroundProperty)); set => SetValue(UseParentBackgroundProperty, value); }

        public Brush ParentBackground { get => (Brush)GetValue(ParentBackgroundProperty); private set => SetValue(ParentBackgroundPropertyKey, value); }

        protected override void OnOpened(RoutedEventArgs e)
        {
            base.OnOpened(e);

            // The brush is built after the base handler runs, only when the flag is set.
            if (UseParentBackground)
            {
                CreateParentBackground();
            }
        }



        protected override void OnClosed(RoutedEventArgs e)
        {
            base.OnClosed(e);

            // Runs whether or not the flag is set, so no brush is left from an earlier opening.
            ClearParentBackground();

        }

        private void CreateParentBackground()
        {
            // If no window is found or its content is not a Visual, no brush is made.
            Visual targetVisual = System.Windows.Window.GetWindow(Parent)?.Content as Visual;

            if (targetVisual != null)
            {
                Point locationFromScreen = targetVisual.PointToScreen(new Point(0, 0));
                Point pt = this.PointToScreen(new Point(0, 0));
                // For example, content at screen (100, 50) and menu at (340, 210) give an offset
                // of (240, 160).
                double xOffset = pt.X - locationFromScreen.X;
                double yOffset = pt.Y - locationFromScreen.Y;


                VisualBrush parentBackground = new VisualBrush(targetVisual);
                parentBackground.Stretch = Stretch.None;
                // Absolute units make this rectangle sit at the menu's position in the content's
                // coordinates, and Stretch.None keeps it at 1:1 scale.
                parentBackground.Viewbox = new Rect(xOffset, yOffset,
                    this.ActualWidth, this.ActualHeight);
                parentBackground.ViewboxUnits = BrushMappingMode.Absolute;
                

                ParentBackground = parentBackground;
            }
        }

        private void ClearParentBackground()
        {
            this.ParentBackground = null;            
        }

        protected override void OnRenderSizeChanged(SizeChangedInfo sizeInfo)
        {
            base.OnRenderSizeChanged(sizeInfo);

            if (IsOpen && UseParentBackground)
            {
            }
        }

    }
}// end
