/*
 * Extends the standard WPF radio button with a footer: a second content slot with its own
 * template, template selector and string format. These reuse the footer properties of
 * ContentControl through AddOwner. Setting Footer updates the read-only HasFooter flag and moves
 * the footer in and out of the logical tree. LogicalChildren reports the footer ahead of the base
 * children, so logical tree walks, resource lookup and property inheritance reach it.
 */
using System;
using System.Collections;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Windowing RadioButton control.
    /// </summary>
    public class RadioButton : System.Windows.Controls.RadioButton
    {
        public RadioButton()
            : base()
        {
        }

        /// <summary>
        /// AddOwner shares the existing property identities, so styles, triggers and bindings
        /// written against the footer properties also apply to this class. Each property gets its
        /// own metadata here with a change callback for this type.
        /// </summary>
        static RadioButton()
        {
            FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(RadioButton), new FrameworkPropertyMetadata(null, OnFooterChanged));
            HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(RadioButton), new FrameworkPropertyMetadata(false));
            // Taken from the key, so this must follow the RegisterReadOnly call above it.
            HasFooterProperty = HasFooterPropertyKey.DependencyProperty;
            FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(RadioButton), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));
            FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(RadioButton), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));
            FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(RadioButton), new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));
            // Makes the default style lookup use the theme style keyed by this RadioButton type
            // rather than the base WPF radio button style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(RadioButton), new FrameworkPropertyMetadata(typeof(RadioButton)));
        }

        /// <summary>
        /// The iterator is evaluated lazily and yields the footer first, then every child from the
        /// base class. When Footer is null, only the base children appear.
        /// </summary>
        protected override System.Collections.IEnumerator LogicalChildren
        {
            get
            {
                //yield each content control that may exist
                if (Footer != null)
                {
                    yield return Footer;
                }

                var baseChildren = base.LogicalChildren;
                while (baseChildren.MoveNext())
                {
                    yield return baseChildren.Current;
                }
            }
        }

        public static DependencyProperty FooterProperty;
        public object Footer
        {
            get
            {
                return this.GetValue(FooterProperty);
            }
            set
            {
                this.SetValue(FooterProperty, value);
            }
        }

        /// <summary>
        /// HasFooter tracks only whether the value is null, so an empty string as the footer still
        /// gives HasFooter true. The flag is written before the virtual hook runs, so overrides
        /// already see the updated flag.
        /// </summary>
        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var c = ((RadioButton)d);
            c.SetValue(HasFooterPropertyKey, (e.NewValue != null));
            c.OnFooterChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// The old footer is removed before the new one is added. An override that skips calling
        /// the base method leaves the logical tree holding the old footer.
        /// </summary>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            this.RemoveLogicalChild(oldFooter);
            this.AddLogicalChild(newFooter);
        }

        private static DependencyPropertyKey HasFooterPropertyKey;
        public static DependencyProperty HasFooterProperty;
        /// <summary>
        /// OnFooterChanged writes through the key directly, so this private setter is not the only
        /// path that changes the flag.
        /// </summary>
        public bool HasFooter
        {
            get
            {
                return Convert.ToBoolean(this.GetValue(HasFooterProperty));
            }
            private set
            {
                this.SetValue(HasFooterPropertyKey, value);
            }
        }

        public static DependencyProperty FooterTemplateProperty;
        public DataTemplate FooterTemplate
        {
            get
            {
                return (DataTemplate)this.GetValue(FooterTemplateProperty);
            }
            set
            {
                this.SetValue(FooterTemplateProperty, value);
            }
        }

        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((RadioButton)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses; the base class does nothing when the template changes.
        /// </summary>
        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        public static DependencyProperty FooterTemplateSelectorProperty;
        public DataTemplateSelector FooterTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)this.GetValue(FooterTemplateSelectorProperty);
            }
            set
            {
                this.SetValue(FooterTemplateSelectorProperty, value);
            }
        }

        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((RadioButton)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses to react to a new template selector.
        /// </summary>
        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

        public static DependencyProperty FooterStringFormatProperty;
        public string FooterStringFormat
        {
            get
            {
                // Convert.ToString turns a null value into an empty string, so an unset format
                // reads as empty rather than null.
                return Convert.ToString(this.GetValue(FooterStringFormatProperty));
            }
            set
            {
                this.SetValue(FooterStringFormatProperty, value);
            }
        }

        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((RadioButton)d).OnFooterStringFormatChanged(Convert.ToString(e.OldValue), Convert.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for subclasses; it receives both values already converted by
        /// Convert.ToString, so a null becomes an empty string here too.
        /// </summary>
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }


    }
}
