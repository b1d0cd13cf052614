/*
 * Declares the shared dependency properties for a spin-style input control built on InputBase. It
 * covers units text, whether the spinner shows and may spin, selection and caret appearance, and
 * an "addon" content slot with its template, template selector and string format. Setting Addon
 * runs a static change callback. That callback first updates the read-only HasAddon flag, then
 * calls a virtual hook that moves the old and new addon in and out of the control's logical tree.
 * The template, selector and format properties forward their changes to empty virtual hooks that
 * derived controls may override.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Holds no fields or logic of its own beyond property storage. Everything here is read or
    /// written through the dependency property system, so styles, triggers and bindings can drive
    /// every value.
    /// </summary>
    public class UpDownBase : InputBase
    {
        /// <summary>
        /// Units is a plain string property with a null default and no change callback, so nothing
        /// in this class reacts when it changes. The Register result is passed through a generic
        /// conversion to DependencyProperty before it is stored.
        /// </summary>
        public static readonly DependencyProperty UnitsProperty =
                Microsoft.VisualBasic.CompilerServices.Conversions.ToGenericParameter<global::System.Windows.DependencyProperty>(global::System.Windows.DependencyProperty.Register("Units", typeof(global::System.String), typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), (global::System.Windows.PropertyMetadata)new global::System.Windows.UIPropertyMetadata((object)null, (global::System.Windows.PropertyChangedCallback)null)));

        /// <summary>
        /// Defaults to true, so a new control reports that its spinner should be shown until a
        /// style, binding or caller sets false. No code here reads the value.
        /// </summary>
        public static readonly DependencyProperty ShowButtonSpinnerProperty =
                Microsoft.VisualBasic.CompilerServices.Conversions.ToGenericParameter<global::System.Windows.DependencyProperty>(global::System.Windows.DependencyProperty.Register("ShowButtonSpinner", typeof(global::System.Boolean), typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), (global::System.Windows.PropertyMetadata)new global::System.Windows.UIPropertyMetadata((object)Microsoft.VisualBasic.CompilerServices.Conversions.ToGenericParameter<global::System.Boolean>(true), (global::System.Windows.PropertyChangedCallback)null)));

        /// <summary>
        /// Defaults to true. Like ShowButtonSpinner it has no change callback, so nothing in this
        /// class reacts to it.
        /// </summary>
        public static readonly DependencyProperty AllowSpinProperty =
                Microsoft.VisualBasic.CompilerServices.Conversions.ToGenericParameter<global::System.Windows.DependencyProperty>(global::System.Windows.DependencyProperty.Register("AllowSpin", typeof(global::System.Boolean), typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), (global::System.Windows.PropertyMetadata)new global::System.Windows.UIPropertyMetadata((object)Microsoft.VisualBasic.CompilerServices.Conversions.ToGenericParameter<global::System.Boolean>(true), (global::System.Windows.PropertyChangedCallback)null)));

        /// <summary>
        /// AddOwner reuses TextBoxBase's existing SelectionBrush identifier instead of registering
        /// a new one. Setting it on this control and on a TextBox therefore uses the same property,
        /// and this type's metadata only changes the default to DefaultSelection.Brush.
        /// </summary>
        public static readonly DependencyProperty SelectionBrushProperty =
                global::System.Windows.Controls.Primitives.TextBoxBase.SelectionBrushProperty.AddOwner(typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), (global::System.Windows.PropertyMetadata)new global::System.Windows.UIPropertyMetadata((object)ixdeMex.Framework.WPF.Controls.DefaultSelection.Brush, (global::System.Windows.PropertyChangedCallback)null));

        /// <summary>
        /// Shares TextBoxBase's SelectionOpacity identifier the same way. For instances of this
        /// type the default is replaced with DefaultSelection.Opacity.
        /// </summary>
        public static readonly DependencyProperty SelectionOpacityProperty =
                global::System.Windows.Controls.Primitives.TextBoxBase.SelectionOpacityProperty.AddOwner(typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), (global::System.Windows.PropertyMetadata)new global::System.Windows.UIPropertyMetadata((object)ixdeMex.Framework.WPF.Controls.DefaultSelection.Opacity, (global::System.Windows.PropertyChangedCallback)null));

        /// <summary>
        /// Shares TextBoxBase's CaretBrush identifier with a null default for this type.
        /// </summary>
        public static readonly DependencyProperty CaretBrushProperty =
                global::System.Windows.Controls.Primitives.TextBoxBase.CaretBrushProperty.AddOwner(typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), (global::System.Windows.PropertyMetadata)new global::System.Windows.UIPropertyMetadata((object)null, (global::System.Windows.PropertyChangedCallback)null));

        /// <summary>
        /// Like the other wrappers below, this accessor only forwards to GetValue and SetValue.
        /// Bindings and styles write the dependency property directly and skip these accessors, so
        /// logic added to a setter would not run for them.
        /// </summary>
        public string Units
        {
            get
            {
                return ((global::System.String)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.UnitsProperty));
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.UnitsProperty, (global::System.String)value);
            }
        }

        public bool ShowButtonSpinner
        {
            get
            {
                return ((global::System.Boolean)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.ShowButtonSpinnerProperty));
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.ShowButtonSpinnerProperty, (global::System.Boolean)value);
            }
        }

        public bool AllowSpin
        {
            get
            {
                return ((global::System.Boolean)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AllowSpinProperty));
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AllowSpinProperty, (global::System.Boolean)value);
            }
        }

        public global::System.Windows.Media.Brush SelectionBrush
        {
            get
            {
                return ((global::System.Windows.Media.Brush)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.SelectionBrushProperty));
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.SelectionBrushProperty, (global::System.Windows.Media.Brush)value);
            }
        }

        public double SelectionOpacity
        {
            get
            {
                return ((global::System.Double)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.SelectionOpacityProperty));
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.SelectionOpacityProperty, (global::System.Double)value);
            }
        }

        public global::System.Windows.Media.Brush CaretBrush
        {
            get
            {
                return ((global::System.Windows.Media.Brush)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.CaretBrushProperty));
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.CaretBrushProperty, (global::System.Windows.Media.Brush)value);
            }
        }

        /// <summary>
        /// Registered with FrameworkPropertyMetadata and the static OnAddonChanged callback. Every
        /// change to Addon, whether from code, a binding or a style, updates HasAddon and the
        /// logical tree.
        /// </summary>
        public static global::System.Windows.DependencyProperty AddonProperty = global::System.Windows.DependencyProperty.Register("Addon", typeof(global::System.Object), typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), new global::System.Windows.FrameworkPropertyMetadata((global::System.Object)null, new global::System.Windows.PropertyChangedCallback(global::ixdeMex.Framework.WPF.Controls.UpDownBase.OnAddonChanged)));

        public object Addon
        {
            get
            {
                return this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AddonProperty);
            }
            set
            {
                // GetObjectValue returns a boxed copy when value is a boxed value type and the
                // same reference otherwise. A struct stored as Addon is therefore not shared with
                // the caller's box.
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AddonProperty, global::System.Runtime.CompilerServices.RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// Routes the framework's static callback to the instance. The cast assumes d is an
        /// UpDownBase or a subclass, which holds because the property is registered with UpDownBase
        /// as owner.
        /// </summary>
        private static void OnAddonChanged(global::System.Windows.DependencyObject d, global::System.Windows.DependencyPropertyChangedEventArgs e)
        {
            global::ixdeMex.Framework.WPF.Controls.UpDownBase b = (global::ixdeMex.Framework.WPF.Controls.UpDownBase)(object)d;
            // HasAddon is set before the virtual hook runs, so an override already sees the
            // updated flag. For example, changing Addon from null to a Button makes HasAddon true,
            // and changing it back to null makes it false.
            b.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.HasAddonPropertyKey, (e.NewValue != null));
            b.OnAddonChanged(e.OldValue, e.NewValue);
        }

        protected virtual void OnAddonChanged(object oldAddon, object newAddon)
        {
            // Removing the old addon before adding the new one means the replaced object stops
            // being a logical child of this control. Overrides that skip calling base would leave
            // the old object attached and keep the new one out of the logical tree.
            this.RemoveLogicalChild(oldAddon);
            this.AddLogicalChild(newAddon);
        }

        /// <summary>
        /// The key is private, so only this class can write HasAddon; outside code gets the public
        /// identifier only. The default is false to match Addon's null default.
        /// </summary>
        private static global::System.Windows.DependencyPropertyKey HasAddonPropertyKey = global::System.Windows.DependencyProperty.RegisterReadOnly("HasAddon", typeof(global::System.Boolean), typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), new global::System.Windows.FrameworkPropertyMetadata((global::System.Object)false));

        /// <summary>
        /// Public identifier for the read-only property, usable in bindings and triggers but not in
        /// SetValue.
        /// </summary>
        public static global::System.Windows.DependencyProperty HasAddonProperty = global::ixdeMex.Framework.WPF.Controls.UpDownBase.HasAddonPropertyKey.DependencyProperty;

        /// <summary>
        /// The value is derived from Addon alone: it is true exactly when Addon is non-null, and is
        /// written by the static Addon callback.
        /// </summary>
        public bool HasAddon
        {
            get
            {
                return ((global::System.Boolean)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.HasAddonProperty));
            }
            private set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.HasAddonPropertyKey, (global::System.Boolean)value);
            }
        }

        /// <summary>
        /// Registered with a change callback, but the callback only forwards to an empty virtual.
        /// Changing the template has no effect here beyond storing the value.
        /// </summary>
        public static global::System.Windows.DependencyProperty AddonTemplateProperty = global::System.Windows.DependencyProperty.Register("AddonTemplate", typeof(global::System.Windows.DataTemplate), typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), new global::System.Windows.FrameworkPropertyMetadata((global::System.Object)null, new global::System.Windows.PropertyChangedCallback(global::ixdeMex.Framework.WPF.Controls.UpDownBase.OnAddonTemplateChanged)));

        public global::System.Windows.DataTemplate AddonTemplate
        {
            get
            {
                return (global::System.Windows.DataTemplate)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AddonTemplateProperty);
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AddonTemplateProperty, (global::System.Windows.DataTemplate)value);
            }
        }

        /// <summary>
        /// Casts the old and new values to DataTemplate. Both may be null when the template is
        /// first set or cleared.
        /// </summary>
        private static void OnAddonTemplateChanged(global::System.Windows.DependencyObject d, global::System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((global::ixdeMex.Framework.WPF.Controls.UpDownBase)(object)d).OnAddonTemplateChanged((global::System.Windows.DataTemplate)e.OldValue, (global::System.Windows.DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Extension point for subclasses; it is empty here, so overrides need not call base.
        /// </summary>
        protected virtual void OnAddonTemplateChanged(global::System.Windows.DataTemplate oldAddonTemplate, global::System.Windows.DataTemplate newAddonTemplate)
        {
        }

        /// <summary>
        /// Stores a DataTemplateSelector with a null default. Changes are forwarded to the virtual
        /// hook below.
        /// </summary>
        public static global::System.Windows.DependencyProperty AddonTemplateSelectorProperty = global::System.Windows.DependencyProperty.Register("AddonTemplateSelector", typeof(global::System.Windows.Controls.DataTemplateSelector), typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), new global::System.Windows.FrameworkPropertyMetadata((global::System.Object)null, new global::System.Windows.PropertyChangedCallback(global::ixdeMex.Framework.WPF.Controls.UpDownBase.OnAddonTemplateSelectorChanged)));

        public global::System.Windows.Controls.DataTemplateSelector AddonTemplateSelector
        {
            get
            {
                return (global::System.Windows.Controls.DataTemplateSelector)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AddonTemplateSelectorProperty);
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AddonTemplateSelectorProperty, (global::System.Windows.Controls.DataTemplateSelector)value);
            }
        }

        /// <summary>
        /// Casts the old and new values to DataTemplateSelector before forwarding. Either may be
        /// null.
        /// </summary>
        private static void OnAddonTemplateSelectorChanged(global::System.Windows.DependencyObject d, global::System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((global::ixdeMex.Framework.WPF.Controls.UpDownBase)(object)d).OnAddonTemplateSelectorChanged((global::System.Windows.Controls.DataTemplateSelector)e.OldValue, (global::System.Windows.Controls.DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook, so base does nothing when a subclass overrides it.
        /// </summary>
        protected virtual void OnAddonTemplateSelectorChanged(global::System.Windows.Controls.DataTemplateSelector oldAddonTemplateSelector, global::System.Windows.Controls.DataTemplateSelector newAddonTemplateSelector)
        {
        }

        /// <summary>
        /// Stores a format string for the addon with a null default. Nothing in this class applies
        /// the format to Addon.
        /// </summary>
        public static global::System.Windows.DependencyProperty AddonStringFormatProperty = global::System.Windows.DependencyProperty.Register("AddonStringFormat", typeof(global::System.String), typeof(global::ixdeMex.Framework.WPF.Controls.UpDownBase), new global::System.Windows.FrameworkPropertyMetadata((global::System.Object)null, new global::System.Windows.PropertyChangedCallback(global::ixdeMex.Framework.WPF.Controls.UpDownBase.OnAddonStringFormatChanged)));

        public string AddonStringFormat
        {
            get
            {
                return ((global::System.String)this.GetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AddonStringFormatProperty));
            }
            set
            {
                this.SetValue(global::ixdeMex.Framework.WPF.Controls.UpDownBase.AddonStringFormatProperty, (global::System.String)value);
            }
        }

        /// <summary>
        /// Forwards the old and new format strings unchanged, including null when the format is
        /// cleared.
        /// </summary>
        private static void OnAddonStringFormatChanged(global::System.Windows.DependencyObject d, global::System.Windows.DependencyPropertyChangedEventArgs e)
        {
            ((global::ixdeMex.Framework.WPF.Controls.UpDownBase)(object)d).OnAddonStringFormatChanged((global::System.String)e.OldValue, (global::System.String)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses that need to react to a new AddonStringFormat.
        /// </summary>
        protected virtual void OnAddonStringFormatChanged(string oldAddonStringFormat, string newAddonStringFormat)
        {
        }
    }
}
