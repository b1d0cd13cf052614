/*
 * Extends the WPF check box with header and footer content slots, plus a CheckBrush value that
 * styles can use. Each slot has its own template, template selector and string format. Header and
 * Footer reuse existing dependency properties through AddOwner. Their change callbacks keep the
 * read-only HasHeader and HasFooter flags in step, and move old and new values out of and into the
 * logical tree. LogicalChildren reports those values ahead of the base children, so logical-tree
 * walks reach them. Template, selector and string-format changes go to protected virtual hooks
 * that are empty here, so subclasses can override them.
 */
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;
using JetBrains.Annotations;

namespace ixdeMex.Framework.WPF.Controls
{
    public class CheckBox : System.Windows.Controls.CheckBox
    {
        public CheckBox()
        {
        }

        static CheckBox()
        {
            // Makes WPF look up the default style keyed by this type instead of the base CheckBox
            // style. Without it, the inherited CheckBox look applies and no template of this type
            // shows Header, Footer or CheckBrush.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(CheckBox), new FrameworkPropertyMetadata(typeof(CheckBox)));
        }

        /// <summary>
        /// This iterator getter yields Header, then Footer, then whatever the base class reports,
        /// and skips null slots. With Header set to a TextBlock and Footer null, the sequence is
        /// the TextBlock followed by the base children. It must match what the Header and Footer
        /// callbacks add with AddLogicalChild.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            get
            {
                if (Header != null)
                {
                    yield return Header;
                }

                if (Footer != null)
                {
                    yield return Footer;
                }

                // The base enumerator can be null, so it is checked before it is walked.
                var baseChildren = base.LogicalChildren;
                if (baseChildren != null)
                {
                    while (baseChildren.MoveNext())
                    {
                        yield return baseChildren.Current;
                    }
                }
            }
        }

        /// <summary>
        /// A plain brush property with a null default and no change callback. It has no effect in
        /// this class; only a style or template that reads it gives it one.
        /// </summary>
        public static readonly DependencyProperty CheckBrushProperty = DependencyProperty.Register(nameof(CheckBrush), typeof(Brush), typeof(CheckBox), new PropertyMetadata(null));

        public Brush CheckBrush
        {
            get
            {
                return (Brush)GetValue(CheckBrushProperty);
            }
            set
            {
                SetValue(CheckBrushProperty, value);
            }
        }

        /// <summary>
        /// Takes the same property object as HeaderedContentControl.Header, so setters and bindings
        /// aimed at that property also target this one. This owner gets its own null default and
        /// change callback.
        /// </summary>
        public static DependencyProperty HeaderProperty = System.Windows.Controls.HeaderedContentControl.HeaderProperty.AddOwner(typeof(CheckBox), new FrameworkPropertyMetadata(null, OnHeaderChanged));

        public object Header
        {
            get
            {
                return GetValue(HeaderProperty);
            }
            set
            {
                SetValue(HeaderProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        private static void OnHeaderChanged([NotNull] DependencyObject d, [NotNull] DependencyPropertyChangedEventArgs e)
        {
            var cBox = (CheckBox)d;
            // The flag is set through the private key before the virtual hook runs, so an override
            // already sees HasHeader matching the new value. Only null clears the flag; an empty
            // string still counts as a header.
            cBox.SetValue(HasHeaderPropertyKey, e.NewValue != null);
            cBox.OnHeaderChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            // Removes the old value from the logical tree before adding the new one. An override
            // that skips this base call leaves the logical tree out of step with what
            // LogicalChildren yields.
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldHeader));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newHeader));
        }

        /// <summary>
        /// Registered read-only, so only code holding this private key can change HasHeader, which
        /// here is the Header callback. The public field below lets triggers and bindings read the
        /// flag.
        /// </summary>
        private static DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(CheckBox), new FrameworkPropertyMetadata((object)false));
        public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

        public bool HasHeader
        {
            get
            {
                // GetValue returns the stored bool boxed, and it starts as false from the metadata
                // default.
                return Conversions.ToBoolean(GetValue(HasHeaderProperty));
            }
            private set
            {
                SetValue(HasHeaderPropertyKey, value);
            }
        }

        public static DependencyProperty HeaderTemplateProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(CheckBox), new FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));
        public DataTemplate HeaderTemplate
        {
            get
            {
                return (DataTemplate)GetValue(HeaderTemplateProperty);
            }
            set
            {
                SetValue(HeaderTemplateProperty, value);
            }
        }

        /// <summary>
        /// Forwards typed old and new values to the instance hook. A null template casts to null
        /// and passes through unchanged.
        /// </summary>
        private static void OnHeaderTemplateChanged([NotNull] DependencyObject d, [NotNull] DependencyPropertyChangedEventArgs e)
        {
            ((CheckBox)d).OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty extension point. A new template is picked up by whatever template binds
        /// HeaderTemplate, not by code here.
        /// </summary>
        protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
        {
        }

        public static DependencyProperty HeaderTemplateSelectorProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(CheckBox), new FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));
        public DataTemplateSelector HeaderTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty);
            }
            set
            {
                SetValue(HeaderTemplateSelectorProperty, value);
            }
        }

        /// <summary>
        /// Same forwarding pattern as the header template callback, typed for selectors.
        /// </summary>
        private static void OnHeaderTemplateSelectorChanged([NotNull] DependencyObject d, [NotNull] DependencyPropertyChangedEventArgs e)
        {
            ((CheckBox)d).OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty extension point for subclasses reacting to a selector change.
        /// </summary>
        protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
        {
        }

        public static DependencyProperty HeaderStringFormatProperty = System.Windows.Controls.HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(CheckBox), new FrameworkPropertyMetadata(null, OnHeaderStringFormatChanged));
        public string HeaderStringFormat
        {
            get
            {
                // The stored value is converted with Conversions.ToString rather than cast.
                return Conversions.ToString(GetValue(HeaderStringFormatProperty));
            }
            set
            {
                SetValue(HeaderStringFormatProperty, value);
            }
        }

        /// <summary>
        /// Both old and new values go through the same conversion as the getter before they reach
        /// the hook.
        /// </summary>
        private static void OnHeaderStringFormatChanged([NotNull] DependencyObject d, [NotNull] DependencyPropertyChangedEventArgs e)
        {
            ((CheckBox)d).OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty extension point for header string-format changes.
        /// </summary>
        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }

        /// <summary>
        /// Reuses the ContentControl Footer property through AddOwner, mirroring Header with a null
        /// default and its own callback.
        /// </summary>
        public static DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(CheckBox), new FrameworkPropertyMetadata(null, OnFooterChanged));

        public object Footer
        {
            get
            {
                return GetValue(FooterProperty);
            }
            set
            {
                SetValue(FooterProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        private static void OnFooterChanged([NotNull] DependencyObject d, [NotNull] DependencyPropertyChangedEventArgs e)
        {
            var cBox = (CheckBox)d;
            // As with Header, HasFooter is updated before the hook runs, and only a null footer
            // clears it.
            cBox.SetValue(HasFooterPropertyKey, e.NewValue != null);
            cBox.OnFooterChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            // Keeps the logical tree in step with LogicalChildren. Overrides need to call this
            // base version.
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldFooter));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newFooter));
        }

        /// <summary>
        /// Read-only flag writable only through this private key, which the Footer callback uses.
        /// The public field below exposes it for reading.
        /// </summary>
        private static DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(CheckBox), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

        public bool HasFooter
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasFooterProperty));
            }
            private set
            {
                SetValue(HasFooterPropertyKey, value);
            }
        }

        /// <summary>
        /// Footer template, added by owner from ContentControl. Its callback only forwards to the
        /// empty virtual hook.
        /// </summary>
        public static DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(CheckBox), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));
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

        /// <summary>
        /// Casts the old and new values to DataTemplate for the instance hook; null passes through.
        /// </summary>
        private static void OnFooterTemplateChanged([NotNull] DependencyObject d, [NotNull] DependencyPropertyChangedEventArgs e)
        {
            ((CheckBox)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        /// <summary>
        /// Footer template selector, handled the same way as the header selector.
        /// </summary>
        public static DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(CheckBox), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));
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

        private static void OnFooterTemplateSelectorChanged([NotNull] DependencyObject d, [NotNull] DependencyPropertyChangedEventArgs e)
        {
            ((CheckBox)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

        /// <summary>
        /// Footer string format. The getter and the callback use the same Conversions.ToString
        /// conversion as the header version.
        /// </summary>
        public static DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(CheckBox), new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));
        public string FooterStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(FooterStringFormatProperty));
            }
            set
            {
                SetValue(FooterStringFormatProperty, value);
            }
        }

        private static void OnFooterStringFormatChanged([NotNull] DependencyObject d, [NotNull] DependencyPropertyChangedEventArgs e)
        {
            ((CheckBox)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty extension point; the footer template and selector hooks above are also empty.
        /// </summary>
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }
    }
}
