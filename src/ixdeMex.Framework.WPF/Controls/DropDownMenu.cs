using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Represents a drop-down or pop-up menu within an item.
    /// </summary>
    [System.Windows.TemplatePart(Name = "PART_Popup", Type = typeof(System.Windows.Controls.Primitives.Popup))]
    public class DropDownMenu : ItemsControl
    {

        #region Fields

        /// <summary>
        /// Identifies the <see cref="DropDownMenu.PART_Popup"/> template part.
        /// </summary>
        public const string PART_Popup = "PART_Popup";

        /// <summary>
        /// Holds the popup found in the current template so its placement callback can be detached
        /// when the template is replaced; stays null when the template has no PART_Popup.
        /// </summary>
        private System.Windows.Controls.Primitives.Popup _Popup = default;

        #endregion

        #region Constructors

        /// <summary>
        /// Instantiates a new <see cref="DropDownMenu"/> item.
        /// </summary>
        public DropDownMenu() : base() => (this).AddHandler(System.Windows.Controls.Primitives.ButtonBase.ClickEvent, new RoutedEventHandler(OnButtonClick));

        #endregion

        #region Properties

        /// <summary>
        /// Gets an enumerator of available logical children.
        /// </summary>
        protected override System.Collections.IEnumerator LogicalChildren
        {
            get
            {
                // Content is yielded only when non-null, so a menu with no content reports just
                // its items as logical children.
                if (Content is not null)
                    yield return this.Content;
                {
                    // The base enumerator supplies the items, so Content comes first and the items
                    // follow, with nothing yielded twice by this getter.
                    var withBlock = base.LogicalChildren;
                    while (withBlock.MoveNext())
                        yield return withBlock.Current;
                }
            }
        }


        /// <summary>
        /// An object that represents the content.
        /// </summary>
        public object Content { get => GetValue(ContentProperty); set => SetValue(ContentProperty, RuntimeHelpers.GetObjectValue(value)); }

        /// <summary>
        /// Identifies the <see cref="Content"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ContentProperty = System.Windows.Controls.ContentControl.ContentProperty.AddOwner(typeof(DropDownMenu), new FrameworkPropertyMetadata(null, OnContentChanged));

        private static void OnContentChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (DropDownMenu)d;
            // HasContent follows the new value at once, so triggers on it are updated before the
            // virtual hook runs.
            c.SetValue(HasContentPropertyKey, e.NewValue is not null);
            // GetObjectValue makes boxed value types pass as distinct copies before they reach the
            // logical-tree calls in the hook.
            c.OnContentChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Called when the <see cref="Content"/> dependency property is changed.
        /// </summary>
        /// <param name="oldContent">Old value of the <see cref="Content"/> dependency property.</param>
        /// <param name="newContent">New value of the <see cref="Content"/> dependency property.</param>
        protected virtual void OnContentChanged(object oldContent, object newContent)
        {
            // The old content is detached before the new one is attached, so an object set again
            // is not left with two logical parents; on first set the old value is null.
            this.RemoveLogicalChild((oldContent));
            this.AddLogicalChild((newContent));
        }

        /// <summary>
        /// Readonly property that determines if the <see cref="Content"/> dependency property has been set.
        /// </summary>
        public bool HasContent
        {
            get
            {
                // Reads the public identifier; the value can only be written through
                // HasContentPropertyKey, so callers outside the class see it as read-only.
                return Conversions.ToBoolean(GetValue(HasContentProperty));
            }

            private set
            {
                SetValue(HasContentPropertyKey, value);
            }
        }

        /// <summary>
        /// The key must be initialised before HasContentProperty, because static fields run in text
        /// order and HasContentProperty reads the key's DependencyProperty.
        /// </summary>
        private static readonly DependencyPropertyKey HasContentPropertyKey = DependencyProperty.RegisterReadOnly("HasContent", typeof(bool), typeof(DropDownMenu), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the <see cref="HasContent"/> dependency property.
        /// </summary>
        public static DependencyProperty HasContentProperty = HasContentPropertyKey.DependencyProperty;

        /// <summary>
        /// Gets or sets a data template used to display the content of the control.
        /// </summary>
        public System.Windows.DataTemplate ContentTemplate
        {
            get
            {
                return (System.Windows.DataTemplate)GetValue(ContentTemplateProperty);
            }

            set
            {
                SetValue(ContentTemplateProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="ContentTemplate"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ContentTemplateProperty = System.Windows.Controls.ContentControl.ContentTemplateProperty.AddOwner(typeof(DropDownMenu), new FrameworkPropertyMetadata((System.Windows.DataTemplate)null, OnContentTemplateChanged));

        private static void OnContentTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (DropDownMenu)d;
            c.OnContentTemplateChanged((System.Windows.DataTemplate)e.OldValue, (System.Windows.DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Called when the <see cref="ContentTemplate"/> dependency property is changed.
        /// </summary>
        /// <param name="oldContentTemplate">Old value of the <see cref="ContentTemplate"/> dependency property.</param>
        /// <param name="newContentTemplate">New value of the <see cref="ContentTemplate"/> dependency property.</param>
        protected virtual void OnContentTemplateChanged(System.Windows.DataTemplate oldContentTemplate, System.Windows.DataTemplate newContentTemplate)
        {
        }

        /// <summary>
        /// Gets or sets a data template selector that chooses between one or more content templates to display the content of the control.
        /// </summary>
        public System.Windows.Controls.DataTemplateSelector ContentTemplateSelector
        {
            get
            {
                return (System.Windows.Controls.DataTemplateSelector)GetValue(ContentTemplateSelectorProperty);
            }

            set
            {
                SetValue(ContentTemplateSelectorProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="ContentTemplateSelector"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ContentTemplateSelectorProperty = System.Windows.Controls.ContentControl.ContentTemplateSelectorProperty.AddOwner(typeof(DropDownMenu), new FrameworkPropertyMetadata((System.Windows.Controls.DataTemplateSelector)null, OnContentTemplateSelectorChanged));

        private static void OnContentTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (DropDownMenu)d;
            c.OnContentTemplateSelectorChanged((System.Windows.Controls.DataTemplateSelector)e.OldValue, (System.Windows.Controls.DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Called when the <see cref="ContentTemplateSelector"/> dependency property is changed.
        /// </summary>
        /// <param name="oldContentTemplateSelector">Old value of the <see cref="ContentTemplateSelector"/> dependency property.</param>
        /// <param name="newContentTemplateSelector">New value of the <see cref="ContentTemplateSelector"/> dependency property.</param>
        protected virtual void OnContentTemplateSelectorChanged(System.Windows.Controls.DataTemplateSelector oldContentTemplateSelector, System.Windows.Controls.DataTemplateSelector newContentTemplateSelector)
        {
        }

        /// <summary>
        /// Gets or sets a output string format of the <see cref="Content"/> dependency property.
        /// </summary>
        public string ContentStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(ContentStringFormatProperty));
            }

            set
            {
                SetValue(ContentStringFormatProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="ContentStringFormat"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty ContentStringFormatProperty = System.Windows.Controls.ContentControl.ContentStringFormatProperty.AddOwner(typeof(DropDownMenu), new FrameworkPropertyMetadata(null, OnContentStringFormatChanged));

        private static void OnContentStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (DropDownMenu)d;
            c.OnContentStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Called when the <see cref="ContentStringFormat"/> dependency property is changed.
        /// </summary>
        /// <param name="oldContentStringFormat">Old value of the <see cref="ContentStringFormat"/> dependency property.</param>
        /// <param name="newContentStringFormat">New value of the <see cref="ContentStringFormat"/> dependency property.</param>
        protected virtual void OnContentStringFormatChanged(string oldContentStringFormat, string newContentStringFormat)
        {
        }

        /// <summary>
        /// Gets or sets whether the drop-down portion of this element is open.
        /// </summary>
        public bool IsDropDownOpen
        {
            get
            {
                return Conversions.ToBoolean(GetValue(IsDropDownOpenProperty));
            }

            set
            {
                SetValue(IsDropDownOpenProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="IsDropDownOpen"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty IsDropDownOpenProperty = ComboBox.IsDropDownOpenProperty.AddOwner(typeof(DropDownMenu), new FrameworkPropertyMetadata(false, OnIsDropDownOpenChanged));

        /// <summary>
        /// Shares the ComboBox identifier, so templates and triggers written for
        /// ComboBox.IsDropDownOpen work against this control too.
        /// </summary>
        private static void OnIsDropDownOpenChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = (DropDownMenu)d;
            c.OnIsDropDownOpenChanged(Conversions.ToBoolean(e.OldValue), Conversions.ToBoolean(e.NewValue));
        }

        /// <summary>
        /// Called when the <see cref="IsDropDownOpen"/> dependency property is changed.
        /// </summary>
        /// <param name="oldValue">Old value of the <see cref="IsDropDownOpen"/> dependency property.</param>
        /// <param name="newValue">New value of the <see cref="IsDropDownOpen"/> dependency property.</param>
        protected virtual void OnIsDropDownOpenChanged(bool oldValue, bool newValue)
        {
        }

        /// <summary>
        /// Gets or sets the drop-down area color of the <see cref="DropDownMenu"/>.
        /// </summary>
        public System.Windows.Media.Brush DropDownForeground
        {
            get
            {
                return (System.Windows.Media.Brush)GetValue(DropDownForegroundProperty);
            }

            set
            {
                SetValue(DropDownForegroundProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="DropDownForeground"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty DropDownForegroundProperty = DependencyProperty.Register("DropDownForeground", typeof(System.Windows.Media.Brush), typeof(DropDownMenu), new FrameworkPropertyMetadata());

        /// <summary>
        /// Gets or sets the drop-down area background color of the <see cref="DropDownMenu"/>.
        /// </summary>
        public System.Windows.Media.Brush DropDownBackground
        {
            get
            {
                return (System.Windows.Media.Brush)GetValue(DropDownBackgroundProperty);
            }

            set
            {
                SetValue(DropDownBackgroundProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="DropDownBackground"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty DropDownBackgroundProperty = DependencyProperty.Register("DropDownBackground", typeof(System.Windows.Media.Brush), typeof(DropDownMenu), new FrameworkPropertyMetadata());

        /// <summary>
        /// Gets or sets the drop-down area border brush of the <see cref="DropDownMenu"/>.
        /// </summary>
        public System.Windows.Media.Brush DropDownBorderBrush
        {
            get
            {
                return (System.Windows.Media.Brush)GetValue(DropDownBorderBrushProperty);
            }

            set
            {
                SetValue(DropDownBorderBrushProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="DropDownBorderBrush"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty DropDownBorderBrushProperty = DependencyProperty.Register("DropDownBorderBrush", typeof(System.Windows.Media.Brush), typeof(DropDownMenu), new FrameworkPropertyMetadata());

        /// <summary>
        /// Gets or sets the drop-down border thickness of the <see cref="DropDownMenu"/>.
        /// </summary>
        public System.Windows.Thickness DropDownBorderThickness
        {
            get
            {
                return (System.Windows.Thickness)GetValue(DropDownBorderThicknessProperty);
            }

            set
            {
                SetValue(DropDownBorderThicknessProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="DropDownBorderThickness"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty DropDownBorderThicknessProperty = DependencyProperty.Register("DropDownBorderThickness", typeof(System.Windows.Thickness), typeof(DropDownMenu), new FrameworkPropertyMetadata());

        /// <summary>
        /// Gets or sets the drop-down min width of the <see cref="DropDownMenu"/>.
        /// </summary>
        public double DropDownMinWidth
        {
            get
            {
                return (double)GetValue(DropDownMinWidthProperty);
            }

            set
            {
                SetValue(DropDownMinWidthProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="DropDownMinWidth"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty DropDownMinWidthProperty = DependencyProperty.Register("DropDownMinWidth", typeof(double), typeof(DropDownMenu), new FrameworkPropertyMetadata(0.0));

        /// <summary>
        /// Gets or sets the drop-down configure where should the <see cref="DropDownMenu"/> popup open.
        /// </summary>
        public DropDownMenuPopupPlacement PopupPlacement
        {
            get
            {
                return (DropDownMenuPopupPlacement)GetValue(PopupPlacementProperty);
            }

            set
            {
                SetValue(PopupPlacementProperty, value);
            }
        }

        /// <summary>
        /// Identifies the <see cref="PopupPlacement"/> dependency property.
        /// </summary>
        public static readonly DependencyProperty PopupPlacementProperty = DependencyProperty.Register("PopupPlacement", typeof(DropDownMenuPopupPlacement), typeof(DropDownMenu), new FrameworkPropertyMetadata(DropDownMenuPopupPlacement.Left));

        #endregion

        #region Methods

        /// <summary>
        /// Points the default style key at this type so the theme style for DropDownMenu is picked
        /// up instead of the ItemsControl style.
        /// </summary>
        static DropDownMenu() => DefaultStyleKeyProperty.OverrideMetadata(typeof(DropDownMenu), new FrameworkPropertyMetadata(typeof(DropDownMenu)));

        /// <summary>
        /// Every Click bubbling from inside the menu lands here, including clicks on the toggle
        /// button itself.
        /// </summary>
        private void OnButtonClick(object sender, RoutedEventArgs e)
        {
            // Only a click raised by a DropDownMenuItem closes the popup; other buttons in the
            // template or the content leave it open.
            if (e.OriginalSource is DropDownMenuItem)
                IsDropDownOpen = false;
        }

        /// <summary>
        /// Called when a <see cref="DropDownMenu"/> control template is applied to this <see cref="DropDownMenu"/> control.
        /// </summary>
        public override void OnApplyTemplate()
        {
            // When a template is reapplied, the callback on the previous popup is cleared so that
            // popup no longer calls back into this control.
            if (_Popup is object)
            {
                _Popup.CustomPopupPlacementCallback = default;
            }

            // The cast yields null when the template has no popup part or the part is of another
            // type; placement then falls back to the template's own settings.
            _Popup = GetTemplateChild(PART_Popup) as System.Windows.Controls.Primitives.Popup;
            if (_Popup is object)
            {
                // The callback only takes effect when the template sets the popup's Placement to
                // Custom.
                _Popup.CustomPopupPlacementCallback = (System.Windows.Controls.Primitives.CustomPopupPlacementCallback)(CustomPopupPlacement);
            }

            // The base call comes last so the popup is wired before any template logic in the base
            // runs.
            base.OnApplyTemplate();
        }

        /// <summary>
        /// Called when a <see cref="DropDownMenu.PART_Popup"/> requires custom placement.
        /// </summary>
        /// <param name="popupSize">Desired size for the popup that will be placed.</param>
        /// <param name="targetSize">Size of the element, which will be used as a target for the popup.</param>
        /// <param name="offset">Desired distance between the target (defined by <see cref="DropDownMenu.PART_Popup"/>'s placement target) and the popup.</param>
        /// <returns>Returns value of <see cref="CustomPopupPlacement"/> type that defines offset and primary axis for popup placement.</returns>
        protected System.Windows.Controls.Primitives.CustomPopupPlacement[] CustomPopupPlacement(System.Windows.Size popupSize, System.Windows.Size targetSize, System.Windows.Point offset)
        {
            // y equals the target height, so in every case the popup's top edge sits on the bottom
            // edge of the button.
            double x = 0, y = targetSize.Height;

            switch (PopupPlacement)
            {
                // Left keeps x at 0, lining up the left edges of popup and button.
                case DropDownMenuPopupPlacement.Left:
                    {
                        break;
                    }

                case DropDownMenuPopupPlacement.Center:
                    {
                        // Centres the popup under the button: a 200-wide popup under an 80-wide
                        // button gives x = (-200 + 80) / 2 = -60.
                        x = (-popupSize.Width + targetSize.Width) / 2;
                        break;
                    }

                case DropDownMenuPopupPlacement.Right:
                    {
                        // Lines up the right edges: a 200-wide popup under an 80-wide button gives
                        // x = -120; a narrower popup gives a positive x.
                        x = -popupSize.Width + targetSize.Width;
                        break;
                    }
            }

            // A single placement is returned, so WPF has no alternative position to try when this
            // one runs off screen.
            return new CustomPopupPlacement[] { new CustomPopupPlacement(new Point(x, y), PopupPrimaryAxis.Horizontal) };
        }
        #endregion

    }
}
