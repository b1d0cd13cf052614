/*
 * Shows a floating DragWindow above this WPF thumb while it is being dragged, displaying the
 * thumb's Content with its template, template selector and string format. The four content
 * properties reuse ContentControl's properties, and any change to them is pushed straight into the
 * open window through UpdateContent. OnDraggingChanged creates, styles, fills, shows and positions
 * the window when a drag starts with ShowDragWindow set, and closes it and clears the field
 * otherwise. DragDelta events then keep the window centered over the thumb. The _DragWindow field
 * is the shared state: it is null whenever no window is open.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    public class SliderThumb : System.Windows.Controls.Primitives.Thumb
    {
        public static readonly System.Windows.DependencyProperty ContentProperty;
        public static readonly System.Windows.DependencyProperty ContentTemplateProperty;
        public static readonly System.Windows.DependencyProperty ContentTemplateSelectorProperty;
        public static readonly System.Windows.DependencyProperty ContentStringFormatProperty;
        public static readonly System.Windows.DependencyProperty ShowDragWindowProperty;
        public static readonly System.Windows.DependencyProperty DragWindowStyleProperty;

        static SliderThumb()
        {
            // AddOwner reuses ContentControl's property identity and adds a callback that mirrors
            // every change into an open window. A value set before dragging is not lost: it is
            // copied when the window is created.
            ContentProperty = System.Windows.Controls.ContentControl.ContentProperty.AddOwner(typeof(SliderThumb), new System.Windows.FrameworkPropertyMetadata((object)null, (System.Windows.PropertyChangedCallback)((d, e) => ((SliderThumb)d).UpdateContent())));
            ContentTemplateProperty = System.Windows.Controls.ContentControl.ContentTemplateProperty.AddOwner(typeof(SliderThumb), new System.Windows.FrameworkPropertyMetadata((object)null, (System.Windows.PropertyChangedCallback)((d, e) => ((SliderThumb)d).UpdateContent())));
            ContentTemplateSelectorProperty = System.Windows.Controls.ContentControl.ContentTemplateSelectorProperty.AddOwner(typeof(SliderThumb), new System.Windows.FrameworkPropertyMetadata((object)null, (System.Windows.PropertyChangedCallback)((d, e) => ((SliderThumb)d).UpdateContent())));
            ContentStringFormatProperty = System.Windows.Controls.ContentControl.ContentStringFormatProperty.AddOwner(typeof(SliderThumb), new System.Windows.FrameworkPropertyMetadata((object)null, (System.Windows.PropertyChangedCallback)((d, e) => ((SliderThumb)d).UpdateContent())));
            // Defaults to false, so no window appears unless it is enabled. It is read only when a
            // drag starts, so changing it mid-drag takes effect on the next drag.
            ShowDragWindowProperty = System.Windows.DependencyProperty.Register(nameof(ShowDragWindow),
                                                                                typeof(bool),
                                                                                typeof(SliderThumb),
                                                                                new System.Windows.PropertyMetadata(false));
            // Applied only when the window is created, so changing it during a drag does not
            // restyle a window that is already open.
            DragWindowStyleProperty = System.Windows.DependencyProperty.Register(nameof(DragWindowStyle),
                                                                                 typeof(System.Windows.Style),
                                                                                 typeof(SliderThumb),
                                                                                 new System.Windows.PropertyMetadata((System.Windows.PropertyChangedCallback)null));
            // Makes a theme style keyed on the SliderThumb type apply to this control instead of
            // the base Thumb style.
            System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(SliderThumb), (System.Windows.PropertyMetadata)new System.Windows.FrameworkPropertyMetadata((object)typeof(SliderThumb)));
        }
        public SliderThumb()
        {
            this.DragDelta += this.OnDragDeltaUpdated;
        }

        public object Content
        {
            get
            {
                return this.GetValue(ContentProperty);
            }
            set
            {
                this.SetValue(ContentProperty, value);
            }
        }

        public System.Windows.DataTemplate ContentTemplate
        {
            get
            {
                return (System.Windows.DataTemplate)this.GetValue(ContentTemplateProperty);
            }
            set
            {
                this.SetValue(ContentTemplateProperty, value);
            }
        }

        public System.Windows.Controls.DataTemplateSelector ContentTemplateSelector
        {
            get
            {
                return (System.Windows.Controls.DataTemplateSelector)this.GetValue(ContentTemplateSelectorProperty);
            }
            set
            {
                this.SetValue(ContentTemplateSelectorProperty, value);
            }
        }

        public string ContentStringFormat
        {
            get
            {
                return (string)this.GetValue(ContentStringFormatProperty);
            }
            set
            {
                this.SetValue(ContentStringFormatProperty, value);
            }
        }

        public bool ShowDragWindow
        {
            get
            {
                return (bool)this.GetValue(ShowDragWindowProperty);
            }
            set
            {
                this.SetValue(ShowDragWindowProperty, value);
            }
        }

        public System.Windows.Style DragWindowStyle
        {
            get
            {
                return (System.Windows.Style)this.GetValue(DragWindowStyleProperty);
            }
            set
            {
                this.SetValue(DragWindowStyleProperty, value);
            }
        }

        #region Drag

        /// <summary>
        /// Non-null only between the start of a drag with ShowDragWindow true and the next dragging
        /// change that is not such a start.
        /// </summary>
        private ixdeMex.Framework.WPF.Controls.Primitives.DragWindow _DragWindow;

        /// <summary>
        /// Copies all four content values together, so the window always shows a matching content,
        /// template, selector and format. Does nothing when no window is open.
        /// </summary>
        private void UpdateContent()
        {
            if (this._DragWindow != null)
            {
                var dragWindow = this._DragWindow;
                dragWindow.Content = this.Content;
                dragWindow.ContentTemplate = this.ContentTemplate;
                dragWindow.ContentTemplateSelector = this.ContentTemplateSelector;
                dragWindow.ContentStringFormat = this.ContentStringFormat;
            }
        }

        protected override void OnDraggingChanged(System.Windows.DependencyPropertyChangedEventArgs e)
        {
            base.OnDraggingChanged(e);
            // NewValue arrives boxed as an object. A drag start with ShowDragWindow false falls
            // into the else branch, which only clears the field.
            if (Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(e.NewValue) && this.ShowDragWindow)
            {
                this._DragWindow = new ixdeMex.Framework.WPF.Controls.Primitives.DragWindow();
                if (this.DragWindowStyle != null)
                {
                    this._DragWindow.Style = this.DragWindowStyle;
                }

                // Content is filled in before Show so the window appears with its content.
                // Positioning comes after Show because it depends on the window's ActualWidth and
                // ActualHeight, which are only meaningful once the window has been shown and laid
                // out.
                this.UpdateContent();
                this._DragWindow.Show();
                this.UpdateWindowPosition();
            }
            else
            {
                // The null-conditional call means ending a drag when no window was opened does
                // nothing.
                this._DragWindow?.Close();
                this._DragWindow = null;
            }
        }

        private void OnDragDeltaUpdated(object sender, System.Windows.Controls.Primitives.DragDeltaEventArgs e)
        {
            this.UpdateWindowPosition();
        }

        private void UpdateWindowPosition()
        {
            if (this._DragWindow != null)
            {
                // Position the window above the center of the thumb
                var location = this.PointToScreen(new System.Windows.Point(this.ActualWidth / 2, 0));
                // PointToScreen gives device pixels, while window placement uses
                // device-independent units. For example, at 150% scaling the screen point (300,
                // 600) becomes (200, 400). For an 80×30 window, left is 200 − 40 = 160 and top is
                // 400 − 30 = 370, so the window's bottom edge rests on the thumb's top center.
                var transformation = System.Windows.PresentationSource.FromVisual(this).CompositionTarget.TransformFromDevice;
                var devicePoint = transformation.Transform(location);
                var left = devicePoint.X - this._DragWindow.ActualWidth / 2;
                var top = devicePoint.Y - this._DragWindow.ActualHeight;
                this._DragWindow.UpdatePosition(new System.Windows.Point(left, top));
            }
        }
        #endregion
    }
}
