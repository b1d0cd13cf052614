using System.Collections;
using System.Collections.Generic;
using Microsoft.VisualBasic.CompilerServices;
using Controls = System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls {

    /// <inheritdoc />
    /// <summary>
    /// A enhanced items control.
    /// </summary>
    public class ItemsControl : System.Windows.Controls.HeaderedItemsControl {

        /// <summary>
        /// <see cref="DefaultGroupStyle"/>
        /// </summary>
        public static System.Windows.DependencyProperty DefaultGroupStyleProperty;

        /// <summary>
        /// <see cref="EmptyMessage"/>
        /// </summary>
        public static System.Windows.DependencyProperty EmptyMessageProperty;

        /// <summary>
        /// Private key so only this class sets HasEmptyMessage, derived from EmptyMessage.
        /// </summary>
        private static System.Windows.DependencyPropertyKey HasEmptyMessagePropertyKey;

        /// <summary>
        /// <see cref="HasEmptyMessage"/>
        /// </summary>
        public static System.Windows.DependencyProperty HasEmptyMessageProperty;

        /// <summary>
        /// <see cref="IsLoading"/>
        /// </summary>
        public static System.Windows.DependencyProperty IsLoadingProperty;

        /// <summary>
        /// <see cref="Footer"/>
        /// </summary>
        public static System.Windows.DependencyProperty FooterProperty;

        /// <summary>
        /// Private key so only the Footer change callback and this class set HasFooter.
        /// </summary>
        private static System.Windows.DependencyPropertyKey HasFooterPropertyKey;

        /// <summary>
        /// <see cref="HasFooter"/>
        /// </summary>
        public static System.Windows.DependencyProperty HasFooterProperty;

        /// <summary>
        /// <see cref="FooterTemplate"/>
        /// </summary>
        public static System.Windows.DependencyProperty FooterTemplateProperty;

        /// <summary>
        /// <see cref="FooterTemplateSelector"/>
        /// </summary>
        public static System.Windows.DependencyProperty FooterTemplateSelectorProperty;

        /// <summary>
        /// <see cref="FooterStringFormat"/>
        /// </summary>
        public static System.Windows.DependencyProperty FooterStringFormatProperty;

        /// <summary>
        /// Initializes a new instance of the <see cref="ItemsControl"/> class.
        /// </summary>
        public ItemsControl() { }

        static ItemsControl() {
            // Changes to DefaultGroupStyle are mirrored into the GroupStyle collection by the
            // update callback.
            DefaultGroupStyleProperty = System.Windows.DependencyProperty.Register(nameof(DefaultGroupStyle), typeof(System.Windows.Controls.GroupStyle), typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(default, new System.Windows.PropertyChangedCallback(OnDefaultGroupStyleUpdated)));

            EmptyMessageProperty = System.Windows.DependencyProperty.Register(nameof(EmptyMessage), typeof(string), typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(default, new System.Windows.PropertyChangedCallback(OnEmptyMessageUpdated)));
            HasEmptyMessagePropertyKey = System.Windows.DependencyProperty.RegisterReadOnly(nameof(HasEmptyMessage), typeof(bool), typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(false));
            HasEmptyMessageProperty = HasEmptyMessagePropertyKey.DependencyProperty;

            IsLoadingProperty = System.Windows.DependencyProperty.Register(nameof(IsLoading), typeof(bool), typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(false));

            // Footer and its template, selector and format reuse the property identities of
            // ContentControl's footer properties, so styles written against those can also target
            // this control.
            FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(default, new System.Windows.PropertyChangedCallback(OnFooterChanged)));
            HasFooterPropertyKey = System.Windows.DependencyProperty.RegisterReadOnly(nameof(HasFooter), typeof(bool), typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(false));
            HasFooterProperty = HasFooterPropertyKey.DependencyProperty;
            FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(default, new System.Windows.PropertyChangedCallback(OnFooterTemplateChanged)));
            FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(default, new System.Windows.PropertyChangedCallback(OnFooterTemplateSelectorChanged)));
            FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(default, new System.Windows.PropertyChangedCallback(OnFooterStringFormatChanged)));

            System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ItemsControl), new System.Windows.FrameworkPropertyMetadata(typeof(ItemsControl)));
        }

        /// <inheritdoc />
        protected override IEnumerator LogicalChildren {
            // The footer is reported as the first logical child, ahead of the base children, so it
            // takes part in resource and inheritance lookup.
            get {
                if (Footer != null) { yield return Footer; }
                var e = base.LogicalChildren;
                while (e.MoveNext()) { yield return e.Current; }
            }
        }

        /// <summary>
        /// Gets or sets the default group style to be used.
        /// </summary>
        public System.Windows.Controls.GroupStyle DefaultGroupStyle {
            get { return (System.Windows.Controls.GroupStyle)GetValue(DefaultGroupStyleProperty); }
            set { SetValue(DefaultGroupStyleProperty, value); }
        }
        private static void OnDefaultGroupStyleUpdated(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e) {
            ((ItemsControl)d).OnDefaultGroupStyleUpdated((System.Windows.Controls.GroupStyle)e.OldValue, (System.Windows.Controls.GroupStyle)e.NewValue);
        }
        /// <summary>
        /// A method called when <see cref="DefaultGroupStyle"/> has changed.
        /// </summary>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        protected virtual void OnDefaultGroupStyleUpdated(System.Windows.Controls.GroupStyle oldValue, System.Windows.Controls.GroupStyle newValue) {
            // Only the exact old instance is removed; group styles added by other code stay.
            if (oldValue != null && GroupStyle.Contains(oldValue)) { GroupStyle.Remove(oldValue); }
            // The new style is added only when no group style remains, so an explicitly set
            // GroupStyle takes priority over the default.
            if (newValue != null && GroupStyle.Count == 0) { GroupStyle.Add(newValue); }
        }

        /// <summary>
        /// Gets or sets an optional message to display when there are no items.
        /// </summary>
        public string EmptyMessage {
            get { return Conversions.ToString(GetValue(EmptyMessageProperty)); }
            set { SetValue(EmptyMessageProperty, value); }
        }
        /// <summary>
        /// HasEmptyMessage is false for both null and an empty string.
        /// </summary>
        private static void OnEmptyMessageUpdated(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e) {
            ((ItemsControl)d).HasEmptyMessage = !string.IsNullOrEmpty(Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Queries if an empty message is available and can be rendered.
        /// </summary>
        public bool HasEmptyMessage {
            get { return Conversions.ToBoolean(GetValue(HasEmptyMessageProperty)); }
            private set { SetValue(HasEmptyMessagePropertyKey, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the control is displayed as loading.
        /// </summary>
        public bool IsLoading {
            get { return Conversions.ToBoolean(GetValue(IsLoadingProperty)); }
            set { SetValue(IsLoadingProperty, value); }
        }

        /// <summary>
        /// Gets or sets an footer.
        /// </summary>
        public object Footer {
            get { return GetValue(FooterProperty); }
            set { SetValue(FooterProperty, value); }
        }
        /// <summary>
        /// HasFooter is set before the virtual hook runs, so overrides already see the new state;
        /// it turns true for any non-null footer, including an empty string.
        /// </summary>
        private static void OnFooterChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e) {
            var target = (ItemsControl)d;
            target.SetValue(HasFooterPropertyKey, e.NewValue != null);
            target.OnFooterChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// A method called when <see cref="Footer"/> has changed.
        /// </summary>
        /// <param name="oldFooter">The old value.</param>
        /// <param name="newFooter">The new value.</param>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter) {
            // The old footer is detached before the new one is attached, so swapping footers never
            // leaves both as logical children.
            RemoveLogicalChild(oldFooter);
            AddLogicalChild(newFooter);
        }

        /// <summary>
        /// Gets a value indicating whether the footer is set.
        /// </summary>
        public bool HasFooter {
            get { return Conversions.ToBoolean(GetValue(HasFooterProperty)); }
            private set { SetValue(HasFooterPropertyKey, value); }
        }

        /// <summary>
        /// Gets or sets the template of the footer.
        /// </summary>
        public System.Windows.DataTemplate FooterTemplate {
            get { return (System.Windows.DataTemplate)GetValue(FooterTemplateProperty); }
            set { SetValue(FooterTemplateProperty, value); }
        }
        private static void OnFooterTemplateChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e) {
            ((ItemsControl)d).OnFooterTemplateChanged((System.Windows.DataTemplate)e.OldValue, (System.Windows.DataTemplate)e.NewValue);
        }
        /// <summary>
        /// A method called when <see cref="FooterTemplate"/> has changed.
        /// </summary>
        /// <param name="oldFooterTemplate">The old value.</param>
        /// <param name="newFooterTemplate">The new value.</param>
        protected virtual void OnFooterTemplateChanged(System.Windows.DataTemplate oldFooterTemplate, System.Windows.DataTemplate newFooterTemplate) { }

        /// <summary>
        /// Gets or sets the template selector for the footer dynamic.
        /// </summary>
        public System.Windows.Controls.DataTemplateSelector FooterTemplateSelector {
            get { return (System.Windows.Controls.DataTemplateSelector)GetValue(FooterTemplateSelectorProperty); }
            set { SetValue(FooterTemplateSelectorProperty, value); }
        }
        private static void OnFooterTemplateSelectorChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e) {
            ((ItemsControl)d).OnFooterTemplateSelectorChanged((System.Windows.Controls.DataTemplateSelector)e.OldValue, (System.Windows.Controls.DataTemplateSelector)e.NewValue);
        }
        /// <summary>
        /// A method called when <see cref="FooterTemplateSelector"/> has changed.
        /// </summary>
        /// <param name="oldFooterTemplateSelector">The old value.</param>
        /// <param name="newFooterTemplateSelector">The new value.</param>
        protected virtual void OnFooterTemplateSelectorChanged(System.Windows.Controls.DataTemplateSelector oldFooterTemplateSelector, System.Windows.Controls.DataTemplateSelector newFooterTemplateSelector) { }

        /// <summary>
        /// Gets or sets the format used to display the footer.
        /// </summary>
        public string FooterStringFormat {
            get { return Conversions.ToString(GetValue(FooterStringFormatProperty)); }
            set { SetValue(FooterStringFormatProperty, value); }
        }
        /// <summary>
        /// Old and new values are converted to string before the hook, so null values reach
        /// overrides as null strings.
        /// </summary>
        private static void OnFooterStringFormatChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e) {
            ((ItemsControl)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }
        /// <summary>
        /// A method called when <see cref="FooterStringFormat"/> has changed.
        /// </summary>
        /// <param name="oldFooterStringFormat">The old value.</param>
        /// <param name="newFooterStringFormat">The new value.</param>
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat) { }

    }

}
