/*
 * Extends ToolBar with a footer and its template, selector and string format, plus an
 * AllowOverflow flag and a Notification value. Setting Footer updates the read-only HasFooter and
 * makes the footer a logical child, which LogicalChildren yields ahead of the base children so
 * that resources and inherited values reach it. OnApplyTemplate looks up two panel parts by name
 * and exposes them internally; they stay null until the template is applied, or if it lacks them.
 * Template, selector and format changes call empty virtual hooks that derived classes can fill.
 */
#region Imports

using ixdeMex.Framework.Core.Data;
using System.Collections;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

#endregion

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// Toolbar is a Control that allows to display footer which float at the end of items 
    /// </summary>

    public class Toolbar
        : ToolBar
    {

        #region Private fields

        /// <summary>
        /// Set in OnApplyTemplate. The as-cast leaves it null when the part is missing or of
        /// another type.
        /// </summary>
        private ToolbarPanel _ToolbarPanel;
        private ToolBarOverflowPanel _ToolbarOverflowPanel;

        #endregion

        #region Dependency properties
        /// <summary>
        /// Defaults to true. Nothing in this class reads it, so any effect comes from the style or
        /// template.
        /// </summary>
        public static readonly DependencyProperty AllowOverflowProperty = DependencyProperty.Register("AllowOverflow",
            typeof(bool),
            typeof(Toolbar), new PropertyMetadata(true));

        /// <summary>
        /// No change callback; a plain value for the template to bind to.
        /// </summary>
        public static readonly DependencyProperty NotificationProperty = DependencyProperty.Register("Notification",
            typeof(NotificationMessage),
            typeof(Toolbar),
            new PropertyMetadata(default(PropertyChangedCallback)));


        /// <summary>
        /// AddOwner reuses the existing property identity while giving this type a null default and
        /// its own change callback.
        /// </summary>
        public static DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(Toolbar),
            new FrameworkPropertyMetadata(null, OnFooterChanged));

        /// <summary>
        /// The key stays private so only this class can write HasFooter. HasFooterProperty below
        /// exposes it for reading and triggers.
        /// </summary>
        private static DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter",
            typeof(bool),
            typeof(Toolbar),
            new FrameworkPropertyMetadata(false));

        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

        public static DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(Toolbar),
            new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));

        public static DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(Toolbar),
            new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));

        public static DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(Toolbar),
            new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));

        #endregion

        #region I-structors

        public Toolbar()
            : base()
        {
        }

        static Toolbar()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Toolbar), new FrameworkPropertyMetadata(typeof(Toolbar)));
        }

        #endregion

        #region Public properties

        /// <summary>
        /// Logical children drive resource lookup and inherited property values. Without the footer
        /// here, a footer element would not find the toolbar's resources.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            // use a wrapper enumerator to insert footer onto collection
            // to provide for Footer which is a individual dependency property
            get
            {
                if (Footer != null)
                {
                    // A null footer is skipped, so the enumeration matches the base one when no
                    // footer is set.
                    yield return Footer;
                }
                IEnumerator enumerator = base.LogicalChildren;
                while (enumerator.MoveNext())
                {
                    yield return enumerator.Current;
                }
            }
        }

        internal ToolbarPanel ToolbarPanel
        {
            get
            {
                return _ToolbarPanel;
            }
        }
        internal ToolBarOverflowPanel ToolbarOverflowPanel
        {
            get
            {
                return _ToolbarOverflowPanel;
            }
        }

        public bool AllowOverflow
        {
            get
            {
                return (bool)GetValue(AllowOverflowProperty);
            }
            set
            {
                SetValue(AllowOverflowProperty, value);
            }
        }

        public NotificationMessage Notification
        {
            get
            {
                return (NotificationMessage)GetValue(NotificationProperty);
            }
            set
            {
                SetValue(NotificationProperty, value);
            }
        }

        public object Footer
        {
            get
            {
                return GetValue(FooterProperty);
            }
            set
            {
                SetValue(FooterProperty, value);
            }
        }

        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Toolbar c = (Toolbar)d;
            // HasFooter is true for any non-null footer. It is updated before the virtual hook
            // runs, so overrides already see the new value.
            c.SetValue(HasFooterPropertyKey, (e.NewValue != null));

            c.OnFooterChanged(e.OldValue, e.NewValue);
        }

        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            // The old footer is detached from the logical tree before the new one is attached,
            // keeping one footer child at a time.
            RemoveLogicalChild(oldFooter);
            AddLogicalChild(newFooter);
        }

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
            ((Toolbar)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook for derived classes; nothing here reacts to template changes.
        /// </summary>
        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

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
            ((Toolbar)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook for derived classes.
        /// </summary>
        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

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

        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Toolbar)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for derived classes.
        /// </summary>
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }

        #endregion

        #region Public methods
        public override void OnApplyTemplate()
        {
            // The base call comes first so the new template is in place before its parts are
            // looked up.
            base.OnApplyTemplate();

            // The names must match those in the template. The parts are looked up again each time
            // a template is applied, so the fields follow the current template.
            _ToolbarPanel = GetTemplateChild("PART_ToolBarPanel") as ToolbarPanel;
            _ToolbarOverflowPanel = GetTemplateChild("PART_ToolBarOverflowPanel") as ToolBarOverflowPanel;
        }
        #endregion

    }
}
