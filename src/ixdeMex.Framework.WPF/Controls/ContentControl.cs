using System.Collections;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>Provides a content control that has a HeaderedContentControl layout with an optional second footer area below.</summary>
    public class ContentControl : HeaderedContentControl
    {
        /// <summary>Identifies the <see cref="Footer"/> Dependency property.</summary>
        public static DependencyProperty FooterProperty;

        /// <summary>
        /// Kept private so only this class can set HasFooter. Outside code can read
        /// HasFooterProperty but cannot write it.
        /// </summary>
        private static DependencyPropertyKey HasFooterPropertyKey;

        /// <summary>Identifies the <see cref="HasFooter"/> Dependency read-only property.</summary>
        public static DependencyProperty HasFooterProperty;

        /// <summary>Identifies the <see cref="FooterTemplate"/> Dependency property.</summary>
        public static DependencyProperty FooterTemplateProperty;

        /// <summary>Identifies the <see cref="FooterTemplateSelector"/> Dependency property.</summary>
        public static DependencyProperty FooterTemplateSelectorProperty;

        /// <summary>Identifies the <see cref="FooterStringFormat"/> Dependency property.</summary>
        public static DependencyProperty FooterStringFormatProperty;

        /// <summary>Initioalizes a new <see cref="ContentControl"/> instance.</summary>
        public ContentControl()
        {
        }

        static ContentControl()
        {
            // The change callback keeps HasFooter and the logical tree in step with Footer.
            // Registering without it would leave both stale.
            FooterProperty = DependencyProperty.Register(nameof(Footer), typeof(object), typeof(ContentControl), new FrameworkPropertyMetadata(null, OnFooterChanged));
            HasFooterPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasFooter), typeof(bool), typeof(ContentControl), new FrameworkPropertyMetadata(false));
            // This must come from the key registered above. A separately registered property would
            // be a different property and would never update.
            HasFooterProperty = HasFooterPropertyKey.DependencyProperty;
            FooterTemplateProperty = DependencyProperty.Register(nameof(FooterTemplate), typeof(DataTemplate), typeof(ContentControl), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));
            FooterTemplateSelectorProperty = DependencyProperty.Register(nameof(FooterTemplateSelector), typeof(DataTemplateSelector), typeof(ContentControl), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));
            FooterStringFormatProperty = DependencyProperty.Register(nameof(FooterStringFormat), typeof(string), typeof(ContentControl), new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));

            // Without this the control would pick up the HeaderedContentControl template, which
            // has no footer area.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(ContentControl), new FrameworkPropertyMetadata(typeof(ContentControl)));
        }

        /// <summary>
        /// Gets an enumerator to the control's logical children.
        /// </summary>
        /// <value>
        /// An enumerator of the control's logical children.
        /// </value>
        protected override IEnumerator LogicalChildren
        {
            get
            {
                // Footer must be listed here as well as added through AddLogicalChild, or tree
                // walks and resource and inheritance lookups skip it.
                if (Header != null)
                    yield return Header;
                if (Content != null)
                    yield return Content;

                if (Footer != null)
                    yield return Footer;
            }
        }

        /// <summary>
        /// Gets or sets the content for the control's footer.
        /// </summary>
        /// <value>
        /// An object that contains the footer for the <see cref="ContentControl"/>. This is a dependency
        /// property.
        /// </value>
        public object Footer
        {
            get
            {
                return GetValue(FooterProperty);
            }
            set
            {
                // GetObjectValue copies boxed value types, so the stored footer does not share the
                // caller's boxed instance.
                SetValue(FooterProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = (ContentControl)d;
            // HasFooter is true for any non-null footer, including an empty string.
            control.SetValue(HasFooterPropertyKey, (e.NewValue is object));
            // An override of the virtual method runs after HasFooter is already updated.
            control.OnFooterChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Invoked when the <see cref="Footer"/> property changes.
        /// </summary>
        /// <param name="oldFooter">
        /// The old value of the <see cref="Footer"/> property.
        /// </param>
        /// <param name="newFooter">
        /// The new value of the <see cref="Footer"/> property.
        /// </param>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            // Removal comes before adding, so swapping a footer never leaves both objects
            // parented. A subclass override that skips the base call leaves the logical tree
            // unchanged.
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldFooter));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newFooter));
        }

        /// <summary>
        /// Gets a value indicating whether the control has a footer.
        /// </summary>
        /// <value>
        /// True if the control has a footer present; otherwise false. This is a dependency property.
        /// </value>
        public bool HasFooter
        {
            get
            {
                // An unset value reads as the registered default of false.
                return Conversions.ToBoolean(GetValue(HasFooterProperty));
            }
            private set
            {
                SetValue(HasFooterPropertyKey, value);
            }
        }

        /// <summary>
        /// Gets or sets the data template used to display the content of the control's footer.
        /// </summary>
        /// <value>
        /// The template that specifies the visualization of the footer object. This is a dependency property.
        /// </value>
        public DataTemplate FooterTemplate
        {
            get
            {
                return (DataTemplate)GetValue(FooterTemplateProperty);
            }
            set
            {
                SetValue(FooterTemplateProperty, value);
            }
        }

        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ContentControl)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Called when the value of the <see cref="FooterTemplate" /> property changes.
        /// </summary>
        /// <param name="oldFooterTemplate">
        /// The old value of the <see cref="FooterTemplate" /> property.
        /// </param>
        /// <param name="newFooterTemplate">
        /// value of the <see cref="FooterTemplate" /> property.
        /// </param>
        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        /// <summary>
        /// Gets or sets the style template selector used to apply style templates to the control's footer.
        /// </summary>
        /// <value>
        /// The template selector that is used to apply style templates to the <see cref="Footer" />. This is a dependency
        /// property.
        /// </value>
        public DataTemplateSelector FooterTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(FooterTemplateSelectorProperty);
            }
            set
            {
                SetValue(FooterTemplateSelectorProperty, value);
            }
        }

        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ContentControl)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Called when the value of the <see cref="FooterTemplateSelector" /> property changes.
        /// </summary>
        /// <param name="oldFooterTemplateSelector">
        /// The old value of the <see cref="FooterTemplateSelector" /> property.
        /// </param>
        /// <param name="newFooterTemplateSelector">
        /// The value of the <see cref="FooterTemplateSelector" /> property.
        /// </param>
        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

        /// <summary>
        /// Gets or sets a composite string that specifies how to format the Footer if it is displayed as a string.
        /// </summary>
        /// <value>
        /// A string that specifies how to format the Footer if it is displayed as a string. This is a dependency
        /// property.
        /// </value>
        public string FooterStringFormat
        {
            get
            {
                // Conversions.ToString keeps null as null, so an unset format stays null rather
                // than becoming empty.
                return Conversions.ToString(GetValue(FooterStringFormatProperty));
            }
            set
            {
                SetValue(FooterStringFormatProperty, value);
            }
        }

        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ContentControl)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Called when the value of the <see cref="FooterStringFormat" /> property changes.
        /// </summary>
        /// <param name="oldFooterStringFormat">
        /// The old value of the <see cref="FooterStringFormat" /> property.
        /// </param>
        /// <param name="newFooterStringFormat">
        /// The new value of the <see cref="FooterStringFormat" /> property.
        /// </param>
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }
    }
}
