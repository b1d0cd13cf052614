/*
 * Keeps the content of every visited tab alive by placing each tab's content presenter in a
 * template panel named by PART_ItemsHolder, then showing only the selected one and collapsing and
 * disabling the rest. Presenters are created lazily, from OnApplyTemplate, from the first
 * ContainersGenerated status, from item adds and from selection changes, all of which route
 * through UpdateSelectedItem. Presenters are found again by comparing their Content with an item's
 * content, which OnItemsChanged uses to drop presenters for removed items. The control also adds
 * Header and Footer slots with templates and read-only HasHeader and HasFooter flags, and adds
 * both to the logical tree. When a selected tab is hidden, the first visible tab is selected.
 */
#nullable enable
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Items that are already TabItem instances serve as their own containers; any other item is
    /// wrapped in a new TabItem.
    /// </summary>
    public class TabControl : System.Windows.Controls.TabControl
    {
        /// <summary>
        /// If the applied template has no Panel with this name, _ItemsHolder stays null and no
        /// presenters are created, moved or shown by this class.
        /// </summary>
        public const string PART_ItemsHolder = "PART_ItemsHolder";
        /// <summary>
        /// Null until OnApplyTemplate finds the part; every method that touches presenters checks
        /// it first.
        /// </summary>
        private Panel _ItemsHolder;

        /// <summary>
        /// Defaults to false; this class stores the flag but does not act on it itself.
        /// </summary>
        public static DependencyProperty CanReorderTabsProperty = DependencyProperty.Register("CanReorderTabs", typeof(bool), typeof(TabControl), new FrameworkPropertyMetadata(false));

        // -- Header -- //

        public bool CanReorderTabs
        {
            get
            {
                // The property is registered as bool with a false default, so the stored value
                // converts directly.
                return Conversions.ToBoolean(GetValue(CanReorderTabsProperty));
            }

            set
            {
                SetValue(CanReorderTabsProperty, value);
            }
        }

        /// <summary>
        /// AddOwner shares the HeaderedContentControl property identity while giving this type its
        /// own null default and change callback.
        /// </summary>
        public static readonly DependencyProperty HeaderProperty = System.Windows.Controls.HeaderedContentControl.HeaderProperty.AddOwner(typeof(TabControl), new FrameworkPropertyMetadata((object)null, new PropertyChangedCallback(OnHeaderChanged)));

        public object Header
        {
            get
            {
                return GetValue(HeaderProperty);
            }

            set
            {
                // GetObjectValue boxes a fresh copy when value is a boxed value type, so the
                // stored header is not the caller's box.
                SetValue(HeaderProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// Runs for every Header change, so HasHeader always reflects the current value before
        /// derived classes are notified.
        /// </summary>
        private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            TabControl obj = (TabControl)d;
            // Any non-null header counts, so an empty string still sets HasHeader to true.
            obj.SetValue(HasHeaderPropertyKey, e.NewValue != null);
            obj.OnHeaderChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// The old header leaves the logical tree before the new one joins, so replacing header A
        /// with B leaves only B as this control's logical child.
        /// </summary>
        protected virtual void OnHeaderChanged(object? oldHeader, object newHeader)
        {
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldHeader));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newHeader));
        }

        /// <summary>
        /// The key stays private so only OnHeaderChanged can write HasHeader; outside code gets the
        /// read-only HasHeaderProperty.
        /// </summary>
        private static readonly DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(TabControl), new FrameworkPropertyMetadata(false));
        public static readonly DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

        public bool HasHeader
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasHeaderProperty));
            }

            private set
            {
                SetValue(HasHeaderPropertyKey, value);
            }
        }

        /// <summary>
        /// Shares HeaderedContentControl's template property so templates written for headered
        /// controls apply the same way here.
        /// </summary>
        public static readonly DependencyProperty HeaderTemplateProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(TabControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnHeaderTemplateChanged)));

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

        private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((TabControl)d).OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook that derived classes can override to react to a new header template.
        /// </summary>
        protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
        {
        }

        /// <summary>
        /// Reused from HeaderedContentControl; selects a header template per header value.
        /// </summary>
        public static readonly DependencyProperty HeaderTemplateSelectorProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(TabControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnHeaderTemplateSelectorChanged)));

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

        private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((TabControl)d).OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook for derived classes, raised after the selector changes.
        /// </summary>
        protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
        {
        }

        /// <summary>
        /// Format string applied to the header when it is shown as text.
        /// </summary>
        public static readonly DependencyProperty HeaderStringFormatProperty = System.Windows.Controls.HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(TabControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnHeaderStringFormatChanged)));

        public string HeaderStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(HeaderStringFormatProperty));
            }

            set
            {
                SetValue(HeaderStringFormatProperty, value);
            }
        }

        private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((TabControl)d).OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for derived classes, raised with the old and new format strings.
        /// </summary>
        protected virtual void OnHeaderStringFormatChanged(string? oldHeaderStringFormat, string? newHeaderStringFormat)
        {
        }

        // -- Footer -- //

        public static readonly DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(TabControl), new FrameworkPropertyMetadata((object)null, new PropertyChangedCallback(OnFooterChanged)));

        /// <summary>
        /// Goes through OnFooterChanged, which updates HasFooter and the logical tree the same way
        /// Header does.
        /// </summary>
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

        /// <summary>
        /// Mirrors the header callback: refreshes HasFooter first, then forwards to the overridable
        /// instance method.
        /// </summary>
        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            TabControl obj = (TabControl)d;
            // Any non-null footer, even an empty string, makes HasFooter true.
            obj.SetValue(HasFooterPropertyKey, e.NewValue != null);
            obj.OnFooterChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Removing before adding keeps exactly one footer in the logical tree after a swap.
        /// </summary>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldFooter));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newFooter));
        }

        /// <summary>
        /// Private key so only the footer callback can set HasFooter; callers see HasFooterProperty
        /// read-only.
        /// </summary>
        private static readonly DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(TabControl), new FrameworkPropertyMetadata(false));
        public static readonly DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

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
        /// Shares ContentControl's footer template property identity with a callback added for this
        /// type.
        /// </summary>
        public static readonly DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(TabControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnFooterTemplateChanged)));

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
            ((TabControl)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook for derived classes.
        /// </summary>
        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        /// <summary>
        /// Shares ContentControl's footer selector property identity.
        /// </summary>
        public static readonly DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(TabControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnFooterTemplateSelectorChanged)));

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
            ((TabControl)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook for derived classes.
        /// </summary>
        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

        /// <summary>
        /// Format string for the footer, shared with ContentControl's property.
        /// </summary>
        public static readonly DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(TabControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnFooterStringFormatChanged)));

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
            ((TabControl)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for derived classes.
        /// </summary>
        protected virtual void OnFooterStringFormatChanged(string? oldFooterStringFormat, string? newFooterStringFormat)
        {
        }

        // -- Item Header -- //

        public static DependencyProperty ItemHeaderTemplateProperty = DependencyProperty.Register("ItemHeaderTemplate", typeof(DataTemplate), typeof(TabControl), new FrameworkPropertyMetadata(null, new PropertyChangedCallback((d, e) => ((TabControl)d).OnItemHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue))));

        /// <summary>
        /// Stored only; no logic in this class reads it.
        /// </summary>
        public DataTemplate ItemHeaderTemplate
        {
            get
            {
                return (DataTemplate)GetValue(ItemHeaderTemplateProperty);
            }

            set
            {
                SetValue(ItemHeaderTemplateProperty, value);
            }
        }

        private void OnItemHeaderTemplateChanged(DataTemplate oldValue, DataTemplate newValue)
        {
        }

        /// <summary>
        /// Nullable so that null (the default) can stand for no padding having been set, as
        /// distinct from a zero Thickness.
        /// </summary>
        public static readonly DependencyProperty ItemContentPaddingProperty = DependencyProperty.Register(nameof(ItemContentPadding), typeof(Nullable<Thickness>), typeof(TabControl), new FrameworkPropertyMetadata(default(Nullable<Thickness>)));

        public Nullable<Thickness> ItemContentPadding
        {
            get
            {
                return (Nullable<Thickness>)GetValue(ItemContentPaddingProperty);
            }

            set
            {
                SetValue(ItemContentPaddingProperty, value);
            }
        }

        /// <summary>
        /// Written only in OnSelectionChanged through the private key; readers see it as read-only.
        /// </summary>
        private static readonly DependencyPropertyKey SelectedContainerPropertyKey = DependencyProperty.RegisterReadOnly(nameof(SelectedContainer), typeof(TabItem), typeof(TabControl), new FrameworkPropertyMetadata(default(TabItem)));
        public static readonly DependencyProperty SelectedContainerProperty = SelectedContainerPropertyKey.DependencyProperty;

        /// <summary>
        /// Null when nothing is selected or when the selected item's container has not been
        /// generated yet.
        /// </summary>
        public TabItem SelectedContainer
        {
            get
            {
                return (TabItem)GetValue(SelectedContainerProperty);
            }

            private set
            {
                SetValue(SelectedContainerPropertyKey, value);
            }
        }

        /// <summary>
        /// Points the default style key at this type so a theme style keyed to it is used instead
        /// of the base TabControl style.
        /// </summary>
        static TabControl()
        {
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(TabControl), new FrameworkPropertyMetadata(typeof(TabControl)));
        }

        /// <summary>
        /// The handler removes itself after the first ContainersGenerated status, so it runs the
        /// initial presenter setup only once.
        /// </summary>
        public TabControl()
        {
            ItemContainerGenerator.StatusChanged += ItemContainerGenerator_StatusChanged;
        }

        /// <summary>
        /// Header and Footer are added with AddLogicalChild, and they are yielded here ahead of the
        /// base children so walks of the logical tree reach them too.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            get
            {
                if (Header is not null)
                {
                    yield return Header;
                }

                if (Footer is not null)
                {
                    yield return Footer;
                }

                IEnumerator baseEnumerator = base.LogicalChildren;
                while (baseEnumerator.MoveNext())
                    yield return baseEnumerator.Current;
            }
        }

        /// <summary>
        /// The template part may be missing, and `as Panel` then leaves _ItemsHolder null,
        /// disabling presenter handling.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            // get the items holder
            _ItemsHolder = GetTemplateChild(PART_ItemsHolder) as Panel;

            // when we're doing this, the containers may not have been generated yet. We do the initial update once they are.
            UpdateSelectedItem();
        }

        /// <summary>
        /// Selection containers usually do not exist during OnApplyTemplate, so the first generated
        /// batch triggers the presenter update.
        /// </summary>
        private void ItemContainerGenerator_StatusChanged(object? sender, EventArgs e)
        {
            if (ItemContainerGenerator.Status == GeneratorStatus.ContainersGenerated)
            {
                ItemContainerGenerator.StatusChanged -= ItemContainerGenerator_StatusChanged;
                UpdateSelectedItem();
            }
        }

        /// <summary>
        /// Returning true for TabItem means such items are used directly and never wrapped.
        /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is TabItem;
        }


        protected override DependencyObject GetContainerForItemOverride()
        {
            return new TabItem();
        }

        /// <summary>
        /// The visibility handler added here is removed in ClearContainerForItemOverride, so a
        /// reused container never carries two subscriptions.
        /// </summary>
        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));
            if (element is TabItem tabItem)
            {
                tabItem.IsVisibleChanged += OnTabItemIsVisibleChanged;
                tabItem.PrepareContainer(this);
            }
        }

        /// <summary>
        /// Undoes PrepareContainerForItemOverride in the reverse order of its setup.
        /// </summary>
        protected override void ClearContainerForItemOverride(DependencyObject element, object item)
        {
            base.ClearContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));
            if (element is TabItem tabItem)
            {
                tabItem.IsVisibleChanged -= OnTabItemIsVisibleChanged;
                tabItem.ClearContainer(this);
            }
        }

        /// <summary>
        /// Ignored while this control is hidden, because hiding the whole control also turns every
        /// tab's IsVisible false and should not move the selection.
        /// </summary>
        private void OnTabItemIsVisibleChanged(object sender, DependencyPropertyChangedEventArgs e)
        {
            if (IsVisible)
            {
                TabItem tabItem = (TabItem)sender;
                // Acts only on the selected tab, when it has just become invisible and its logical
                // parent is this control.
                if (!tabItem.IsVisible && tabItem.IsSelected && ReferenceEquals(tabItem.Parent, this))
                {
                    // Select the first visible tab item so that when we hide the tab, we end
                    // up on a tab item that's visible after hiding the tab
                    TabItem next = (from i in Items.Cast<object>().Select(x => (TabItem)(GetTabItem(RuntimeHelpers.GetObjectValue(x)))) where i is not null && i.IsVisible select i).FirstOrDefault();
                    // The search runs from the start of Items, so hiding B in tabs A, B, C selects
                    // A, not C; if no tab is visible the selection stays put.
                    if (next is not null)
                    {
                        next.IsSelected = true;
                    }
                }
            }
        }
        /// <summary>
        /// Base handling runs first so Items and the generator reflect the change before presenters
        /// are updated.
        /// </summary>
        protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e)
        {
            base.OnItemsChanged(e);
            // A move keeps the count, so the only-tab flag cannot change.
            if (e.Action != NotifyCollectionChangedAction.Move)
            {
                UpdateIsOnlyTab();
            }

            // do this once the container is generated
            if (_ItemsHolder is not null)
            {
                // Each case brings the presenters in _ItemsHolder back in line with Items.
                switch (e.Action)
                {
                    // Only the selected item gets a presenter now; presenters for other new items
                    // are created when they are first selected.
                    case NotifyCollectionChangedAction.Add:
                        UpdateSelectedItem();
                        break;

                    // Presenters for removed items are dropped so their content leaves the panel;
                    // the selection is then re-shown.
                    case NotifyCollectionChangedAction.Remove:
                        {
                            foreach (object? childPresenter in (IEnumerable)(e.OldItems))
                            {
                                ContentPresenter? tabPresenter = FindChildContentPresenter(RuntimeHelpers.GetObjectValue(childPresenter));
                                if (tabPresenter is not null)
                                {
                                    _ItemsHolder.Children.Remove(tabPresenter);
                                }
                            }

                            _ = SelectedItem;
                            UpdateSelectedItem();
                            break;
                        }

                    case NotifyCollectionChangedAction.Replace:
                        {
                            throw new NotImplementedException("Replace not implemented yet");
                        }
                    // Presenters are matched by content rather than position, so reordering needs
                    // no panel change.
                    case NotifyCollectionChangedAction.Move:
                        {
                            break;
                        }

                    // Every presenter is cleared; with items left, the first one is selected and
                    // its presenter rebuilt, while an empty list leaves the panel empty.
                    case NotifyCollectionChangedAction.Reset:
                        {
                            _ItemsHolder.Children.Clear();
                            if (Items.Count > 0)
                            {
                                SelectedItem = RuntimeHelpers.GetObjectValue(Items[0]);
                                UpdateSelectedItem();
                            }

                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Items whose containers are not generated yet are skipped; going from two items to one
        /// passes true to the remaining container.
        /// </summary>
        private void UpdateIsOnlyTab()
        {
            // Need to update IsOnlyTab on all items when Items is changed
            bool isOnlyTab = Items.Count == 1;
            foreach (object? item in (IEnumerable)Items)
            {
                if (ItemContainerGenerator.ContainerFromItem(RuntimeHelpers.GetObjectValue(item)) is TabItem container)
                {
                    container.UpdateIsOnlyTab(isOnlyTab);
                }
            }
        }

        /// <summary>
        /// Base handling updates SelectedItem first, so the presenter shown and SelectedContainer
        /// both match the new selection.
        /// </summary>
        protected override void OnSelectionChanged(SelectionChangedEventArgs e)
        {
            base.OnSelectionChanged(e);
            UpdateSelectedItem();
            SelectedContainer = GetTabItem(RuntimeHelpers.GetObjectValue(SelectedItem));
        }

        /// <summary>
        /// Returns null for a null item or for a data item whose container has not been generated.
        /// </summary>
        private TabItem GetTabItem(object item)
        {
            if (item is null)
            {
                return null;
            }

            if (IsItemItsOwnContainer(RuntimeHelpers.GetObjectValue(item)))
            {
                return (TabItem)item;
            }

            return (TabItem)ItemContainerGenerator.ContainerFromItem(RuntimeHelpers.GetObjectValue(item));
        }

        /// <summary>
        /// Presenters hold a TabItem's Content, so TabItem items compare by that content and plain
        /// data items compare as themselves.
        /// </summary>
        private static object GetContent(object item)
        {
            if (item is TabItem ti)
            {
                return ti.Content;
            }

            return item;
        }

        /// <summary>
        /// Builds the presenter for the selection if needed, then shows every presenter whose
        /// Content is the selected content by reference and collapses and disables the others.
        /// </summary>
        private void UpdateSelectedItem()
        {
            if (_ItemsHolder is not null)
            {
                CreateChildContentPresenter(RuntimeHelpers.GetObjectValue(SelectedItem));

                // show the right child
                object? selectedContent = RuntimeHelpers.GetObjectValue(GetContent(RuntimeHelpers.GetObjectValue(SelectedItem)));
                foreach (ContentPresenter? child in _ItemsHolder.Children)
                {
                    bool isSelected = child.Content == selectedContent;
                    child.Visibility = isSelected ? Visibility.Visible : Visibility.Collapsed;
                    child.IsEnabled = isSelected;
                }
            }
        }

        /// <summary>
        /// Reuses the TabItem's own ContentPresenter rather than making a new one, so each tab
        /// keeps a single presenter.
        /// </summary>
        private void CreateChildContentPresenter(object item)
        {
            if (item is null)
            {
                return;
            }
            // See if it's already created
            ContentPresenter contentPresenter = FindChildContentPresenter(RuntimeHelpers.GetObjectValue(item));
            if (contentPresenter is null)
            {
                // get the content of the tabitem, and wap the visiblity
                // also, we make the tab controls' bound properties flow t othe content presenters
                TabItem tabItem = GetTabItem(RuntimeHelpers.GetObjectValue(item));
                if (tabItem is null)
                {
                    return;
                }
                // Template, selector and format are copied from the Selected* properties once, at
                // creation, and start collapsed until UpdateSelectedItem shows the right one.
                ContentPresenter tabContentPresenter = tabItem.ContentPresenter;
                tabContentPresenter.Content = RuntimeHelpers.GetObjectValue(GetContent(RuntimeHelpers.GetObjectValue(item)));
                tabContentPresenter.ContentTemplate = SelectedContentTemplate;
                tabContentPresenter.ContentTemplateSelector = SelectedContentTemplateSelector;
                tabContentPresenter.ContentStringFormat = SelectedContentStringFormat;
                tabContentPresenter.Visibility = Visibility.Collapsed;

                // the tab item should not have a parent at this point, since it's not generated
                if (tabItem.ContentPresenter.Parent is not null)
                {
                    // An element can belong to only one panel, so the presenter is detached from
                    // any current parent before being added to the holder.
                    tabItem.ContentPresenter.Parent.RemoveChild(tabItem.ContentPresenter);
                }

                _ItemsHolder.Children.Add(tabItem.ContentPresenter);
            }
        }

        /// <summary>
        /// TabItem arguments are unwrapped to their Content; a null content or a missing holder
        /// yields null, otherwise the first presenter whose Content is the same reference.
        /// </summary>
        private ContentPresenter FindChildContentPresenter(object data)
        {
            if (data is TabItem)
            {
                data = ((TabItem)data).Content;
            }

            if (data is null || _ItemsHolder is null)
            {
                return null;
            }

            return _ItemsHolder.Children.Cast<ContentPresenter>().FirstOrDefault(x => x.Content == data);
        }
    }
}
