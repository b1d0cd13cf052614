/*
 * A list box item for step-style lists that carries per-item step state and an optional footer as
 * dependency properties. StepNumber, IsFirst and IsLast are read-only from outside: their setters
 * are internal and write through private property keys, so only code in this assembly can change
 * them. IsCompleted and SelectedBrush are ordinary writable properties. The footer properties
 * reuse ContentControl's footer identifiers through AddOwner. A footer change updates HasFooter
 * and swaps the footer object in the logical tree, while the template, selector and format
 * callbacks forward to empty virtual hooks for subclasses.
 */
#region using

using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

#endregion

namespace ixdeMex.Framework.WPF.Controls
{
    public class StepItem : ListBoxItem
    {
        /// <summary>
        /// Set once in the static constructor and exposed through HorizontalStepItemKey as the
        /// resource key for the horizontal item.
        /// </summary>
        private static ResourceKey _HorizontalStepItemKey;

        /// <summary>
        /// Registered read-only, so SetValue with the public StepNumberProperty throws; writes must
        /// go through this key, as the internal setter does. The default is 0.
        /// </summary>
        private static readonly DependencyPropertyKey StepNumberPropertyKey = DependencyProperty.RegisterReadOnly(nameof(StepNumber), typeof(int), typeof(StepItem), new PropertyMetadata(0));
        public static readonly DependencyProperty StepNumberProperty = StepNumberPropertyKey.DependencyProperty;

        /// <summary>
        /// Same read-only pattern as StepNumber, with a default of false; IsLast follows it too.
        /// </summary>
        private static readonly DependencyPropertyKey IsFirstPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsFirst), typeof(bool), typeof(StepItem), new PropertyMetadata(false));
        public static readonly DependencyProperty IsFirstProperty = IsFirstPropertyKey.DependencyProperty;

        private static readonly DependencyPropertyKey IsLastPropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsLast), typeof(bool), typeof(StepItem), new PropertyMetadata(false));
        public static readonly DependencyProperty IsLastProperty = IsLastPropertyKey.DependencyProperty;

        /// <summary>
        /// BindsTwoWayByDefault means a binding on IsCompleted with no explicit Mode writes changes
        /// back to its source.
        /// </summary>
        public static readonly DependencyProperty IsCompletedProperty = DependencyProperty.Register(nameof(IsCompleted), typeof(bool), typeof(StepItem), new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));

        public static readonly DependencyProperty SelectedBrushProperty = DependencyProperty.Register(nameof(SelectedBrush), typeof(Brush), typeof(StepItem), new PropertyMetadata(null));

        /// <summary>
        /// AddOwner shares ContentControl's Footer property identifier with this type, giving it
        /// its own null default and the OnFooterChanged callback.
        /// </summary>
        public static readonly DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(StepItem), new FrameworkPropertyMetadata(null, OnFooterChanged));
        /// <summary>
        /// Kept in step with Footer by the static OnFooterChanged: true exactly when the footer is
        /// non-null.
        /// </summary>
        private static readonly DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasFooter), typeof(bool), typeof(StepItem), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;
        public static readonly DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(StepItem), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));
        public static readonly DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(StepItem), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));
        public static readonly DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(StepItem), new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));

        public StepItem() : base()
        {
        }

        public static ResourceKey HorizontalStepItemKey
        {
            get
            {
                return StepItem._HorizontalStepItemKey;
            }
        }

        #region ctor
        /// <summary>
        /// Runs once before first use of StepItem; overriding DefaultStyleKey makes WPF look up the
        /// style keyed by typeof(StepItem) instead of the ListBoxItem one.
        /// </summary>
        static StepItem()
        {
            StepItem._HorizontalStepItemKey = new FrameworkResourceKey(FrameworkResourceKeyID.StepItemHorizontal);
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(StepItem), new FrameworkPropertyMetadata(typeof(StepItem)));
        }
        #endregion

        /// <summary>
        /// Read-only to callers outside this assembly; the value stays 0 until internal code
        /// assigns it.
        /// </summary>
        public int StepNumber
        {
            get
            {
                return (int)GetValue(StepNumberProperty);
            }
            internal set
            {
                SetValue(StepItem.StepNumberPropertyKey, value);
            }
        }

        public bool IsFirst
        {
            get
            {
                return (bool)GetValue(IsFirstProperty);
            }
            internal set
            {
                SetValue(StepItem.IsFirstPropertyKey, value);
            }
        }

        public bool IsLast
        {
            get
            {
                return (bool)GetValue(IsLastProperty);
            }
            internal set
            {
                SetValue(StepItem.IsLastPropertyKey, value);
            }
        }

        public bool IsCompleted
        {
            get
            {
                return (bool)GetValue(StepItem.IsCompletedProperty);
            }
            set
            {
                SetValue(StepItem.IsCompletedProperty, value);
            }
        }

        public Brush SelectedBrush
        {
            get
            {
                return (Brush)GetValue(StepItem.SelectedBrushProperty);
            }
            set
            {
                SetValue(StepItem.SelectedBrushProperty, value);
            }
        }

        public object Footer
        {
            get
            {
                return GetValue(StepItem.FooterProperty);
            }
            set
            {
                SetValue(StepItem.FooterProperty, value);
            }
        }

        #region Footer

        /// <summary>
        /// Updates HasFooter before calling the instance hook, so overrides of OnFooterChanged
        /// already see the new value; setting Footer to null sets HasFooter to false.
        /// </summary>
        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            StepItem s = (StepItem)d;
            s.SetValue(StepItem.HasFooterPropertyKey, e.NewValue != null);
            s.OnFooterChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Detaches the old footer and attaches the new one as logical children of this item; an
        /// override that skips the base call leaves the old footer attached.
        /// </summary>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            RemoveLogicalChild(oldFooter);
            AddLogicalChild(newFooter);
        }

        public bool HasFooter
        {
            get
            {
                // Converts the stored value with the Visual Basic runtime's ToBoolean rather than
                // a direct cast.
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToBoolean(GetValue(HasFooterProperty));
            }
            private set
            {
                SetValue(StepItem.HasFooterPropertyKey, value);
            }
        }

        #endregion

        #region FooterTemplate

        public DataTemplate FooterTemplate
        {
            get
            {
                return (DataTemplate)GetValue(StepItem.FooterTemplateProperty);
            }
            set
            {
                SetValue(StepItem.FooterTemplateProperty, value);
            }
        }

        /// <summary>
        /// Casts both values to DataTemplate and forwards them to the virtual hook, which does
        /// nothing here; subclasses override it to react.
        /// </summary>
        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((StepItem)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        #endregion

        #region FooterTemplateSelector

        public DataTemplateSelector FooterTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(StepItem.FooterTemplateSelectorProperty);
            }
            set
            {
                SetValue(StepItem.FooterTemplateSelectorProperty, value);
            }
        }

        /// <summary>
        /// Same forwarding as the template callback, with the values cast to DataTemplateSelector.
        /// </summary>
        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((StepItem)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

        #endregion

        #region FooterStringFormat

        public string FooterStringFormat
        {
            get
            {
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToString(GetValue(StepItem.FooterStringFormatProperty));
            }
            set
            {
                SetValue(StepItem.FooterStringFormatProperty, value);
            }
        }

        /// <summary>
        /// Converts the old and new values with the Visual Basic runtime's ToString before
        /// forwarding them to the empty virtual hook.
        /// </summary>
        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((StepItem)d).OnFooterStringFormatChanged(Microsoft.VisualBasic.CompilerServices.Conversions.ToString(e.OldValue), Microsoft.VisualBasic.CompilerServices.Conversions.ToString(e.NewValue));
        }

        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }

        #endregion

    }

}
