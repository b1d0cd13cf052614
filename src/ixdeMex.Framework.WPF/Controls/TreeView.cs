/*
 * A WPF tree control that adds a two-way bindable selected item, a header and a footer held as
 * logical children, an empty-message flag and a loading flag. Selection is kept in step in both
 * directions. Setting SelectedItem searches the item containers, expanding branches as it goes,
 * and marks the matching container as selected. When the base control's selection changes, the new
 * item is copied back into SelectedItem. A shared re-entrancy flag stops each direction from
 * triggering the other. Changing the header or footer also updates read-only HasHeader and
 * HasFooter flags and moves the old and new values in the logical tree.
 */
#region

using System.Collections;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

#endregion

// TreeView
namespace ixdeMex.Framework.WPF.Controls
{
    public class TreeView : System.Windows.Controls.TreeView
    {
        /// <summary>
        ///     Guards against re-entrant updates between the selected item property and the control's selection
        /// </summary>
        private bool _IsUpdatingSelectedItem;

        /// <summary>
        /// All dependency properties are registered here. Each read-only identifier is taken from
        /// the key registered just before it, so the key must be created first. The header
        /// properties reuse HeaderedContentControl's identifiers and the footer properties reuse
        /// ContentControl's through AddOwner, with this class's own change callbacks.
        /// </summary>
        static TreeView()
        {
            // BindsTwoWayByDefault makes a plain binding on SelectedItem push the user's selection
            // back to its source without Mode=TwoWay.
            SelectedItemProperty = DependencyProperty.Register("SelectedItem", typeof(object), typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnSelectedItemPropertyChanged) {BindsTwoWayByDefault = true});
            HeaderProperty = HeaderedContentControl.HeaderProperty.AddOwner(typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnHeaderChanged));
            // A read-only key means only this class can set HasHeader. Outside code can read the
            // flag but not write it.
            HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(TreeView),
                new FrameworkPropertyMetadata(false));
            HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;
            HeaderTemplateProperty = HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));
            HeaderTemplateSelectorProperty = HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(
                typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));
            HeaderStringFormatProperty = HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnHeaderStringFormatChanged));
            FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnFooterChanged));
            HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(TreeView),
                new FrameworkPropertyMetadata(false));
            HasFooterProperty = HasFooterPropertyKey.DependencyProperty;
            FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));
            FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));
            FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));
            EmptyMessageProperty = DependencyProperty.Register("EmptyMessage", typeof(string), typeof(TreeView),
                new FrameworkPropertyMetadata(null, OnEmptyMessageUpdated));
            HasEmptyMessagePropertyKey = DependencyProperty.RegisterReadOnly("HasEmptyMessage", typeof(bool),
                typeof(TreeView), new FrameworkPropertyMetadata(false));
            HasEmptyMessageProperty = HasEmptyMessagePropertyKey.DependencyProperty;
            IsLoadingProperty = DependencyProperty.Register("IsLoading", typeof(bool), typeof(TreeView)
                , new FrameworkPropertyMetadata(false));
            // Overrides the default style key so the theme style for this type is used instead of
            // the base TreeView style.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TreeView),
                new FrameworkPropertyMetadata(typeof(TreeView)));
        }

        /// <summary>
        /// Yields the header, then the footer, then the base children, and skips null values. This
        /// keeps the values added in OnHeaderChanged and OnFooterChanged enumerable as logical
        /// children of this control.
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

                var children = base.LogicalChildren;
                while (children.MoveNext())
                {
                    yield return children.Current;
                }
            }
        }

        /// <summary>
        /// Exposes the base control's own SelectedItem, which the new SelectedItem property hides.
        /// The two can differ, for example when a value set on SelectedItem matched no container.
        /// </summary>
        public object SourceSelectedItem => base.SelectedItem;

        #region SelectedItem Dependency Property

        /// <summary>
        ///     Get / Set the selected item in the TreeView control.
        /// </summary>
        public static DependencyProperty SelectedItemProperty;

        /// <summary>
        ///     Get / Set the selected item in the TreeView control.
        /// </summary>
        public object SelectedItem
        {
            get => GetValue(SelectedItemProperty);
            set => SetValue(SelectedItemProperty, value);
        }

        /// <summary>
        /// Static callbacks like this one forward to a virtual instance method, so subclasses can
        /// react by overriding it.
        /// </summary>
        private static void OnSelectedItemPropertyChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((TreeView)d).OnSelectedItemUpdated(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Runs only when no sync is already in progress. It finds the container whose DataContext
        /// is the new value and selects it. If no container matches, the tree's own selection is
        /// left as it was.
        /// </summary>
        protected virtual void OnSelectedItemUpdated(object oldValue, object newValue)
        {
            if (!_IsUpdatingSelectedItem)
            {
                _IsUpdatingSelectedItem = true;
                var newItem = GetTreeViewItem(this, newValue);
                if (newItem != null)
                {
                    // Selecting the container makes the base control raise its selection change at
                    // once. Because the flag is still set, OnSelectedItemChanged does not write
                    // the value back.
                    newItem.SetValue(TreeViewItem.IsSelectedProperty, true);
                }

                _IsUpdatingSelectedItem = false;
            }
        }

        #endregion

        #region Header Depedency Property

        public static readonly DependencyProperty HeaderProperty;

        public object Header
        {
            get => GetValue(HeaderProperty);
            set => SetValue(HeaderProperty, value);
        }

        /// <summary>
        /// Updates HasHeader before calling the virtual hook, so an override already sees the new
        /// flag. For example, changing Header from "Title" to null sets HasHeader to false.
        /// </summary>
        private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TreeView)d;
            ctrl.SetValue(HasHeaderPropertyKey, e.NewValue != null);
            ctrl.OnHeaderChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Detaches the old header from this control's logical tree and attaches the new one. This
        /// lets resource lookup and inherited values in a header element resolve through this
        /// control.
        /// </summary>
        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            RemoveLogicalChild(oldHeader);
            AddLogicalChild(newHeader);
        }

        private static readonly DependencyPropertyKey HasHeaderPropertyKey;
        public static DependencyProperty HasHeaderProperty;

        public bool HasHeader
        {
            // Reads the boxed flag through Conversions.ToBoolean. The registered default is false.
            get => Conversions.ToBoolean(GetValue(HasHeaderProperty));
            private set => SetValue(HasHeaderPropertyKey, value);
        }

        public static readonly DependencyProperty HeaderTemplateProperty;

        public DataTemplate HeaderTemplate
        {
            get => (DataTemplate)GetValue(HeaderTemplateProperty);
            set => SetValue(HeaderTemplateProperty, value);
        }

        private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TreeView)d;
            ctrl.OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// This hook and the other empty template, selector and string-format hooks do nothing
        /// here. They exist only as override points for subclasses.
        /// </summary>
        protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
        {
        }

        public static readonly DependencyProperty HeaderTemplateSelectorProperty;

        public DataTemplateSelector HeaderTemplateSelector
        {
            get => (DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty);
            set => SetValue(HeaderTemplateSelectorProperty, value);
        }

        private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TreeView)d;
            ctrl.OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector,
            DataTemplateSelector newHeaderTemplateSelector)
        {
        }

        public static readonly DependencyProperty HeaderStringFormatProperty;

        public string HeaderStringFormat
        {
            get => Conversions.ToString(GetValue(HeaderStringFormatProperty));
            set => SetValue(HeaderStringFormatProperty, value);
        }

        private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TreeView)d;
            ctrl.OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }

        #endregion

        #region Footer Dependency Property

        public static readonly DependencyProperty FooterProperty;

        public object Footer
        {
            get => GetValue(FooterProperty);
            set => SetValue(FooterProperty, value);
        }

        /// <summary>
        /// Works like OnHeaderChanged: HasFooter is set before the hook runs, and the hook moves
        /// the footer in the logical tree.
        /// </summary>
        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TreeView)d;
            ctrl.SetValue(HasFooterPropertyKey, e.NewValue != null);
            ctrl.OnFooterChanged(e.OldValue, e.NewValue);
        }

        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            RemoveLogicalChild(oldFooter);
            AddLogicalChild(newFooter);
        }

        private static readonly DependencyPropertyKey HasFooterPropertyKey;
        public static DependencyProperty HasFooterProperty;

        public bool HasFooter
        {
            get => Conversions.ToBoolean(GetValue(HasFooterProperty));
            private set => SetValue(HasFooterPropertyKey, value);
        }

        public static readonly DependencyProperty FooterTemplateProperty;

        public DataTemplate FooterTemplate
        {
            get => (DataTemplate)GetValue(FooterTemplateProperty);
            set => SetValue(FooterTemplateProperty, value);
        }

        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TreeView)d;
            ctrl.OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        public static readonly DependencyProperty FooterTemplateSelectorProperty;

        public DataTemplateSelector FooterTemplateSelector
        {
            get => (DataTemplateSelector)GetValue(FooterTemplateSelectorProperty);
            set => SetValue(FooterTemplateSelectorProperty, value);
        }

        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TreeView)d;
            ctrl.OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector,
            DataTemplateSelector newFooterTemplateSelector)
        {
        }

        public static readonly DependencyProperty FooterStringFormatProperty;

        public string FooterStringFormat
        {
            get => Conversions.ToString(GetValue(FooterStringFormatProperty));
            set => SetValue(FooterStringFormatProperty, value);
        }

        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var ctrl = (TreeView)d;
            ctrl.OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }

        #endregion

        #region EmptyMessage

        public static DependencyProperty EmptyMessageProperty;

        public string EmptyMessage
        {
            get => Conversions.ToString(GetValue(EmptyMessageProperty));
            set => SetValue(EmptyMessageProperty, value);
        }

        /// <summary>
        /// HasEmptyMessage is true only for a non-empty string. Both null and "" give false, while
        /// "No items" gives true.
        /// </summary>
        private static void OnEmptyMessageUpdated(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((TreeView)d).HasEmptyMessage = !string.IsNullOrEmpty(Conversions.ToString(e.NewValue));
        }

        private static DependencyPropertyKey HasEmptyMessagePropertyKey;
        public static DependencyProperty HasEmptyMessageProperty;

        public bool HasEmptyMessage
        {
            get => Conversions.ToBoolean(GetValue(HasEmptyMessageProperty));
            private set => SetValue(HasEmptyMessagePropertyKey, value);
        }

        #endregion

        #region IsLoading

        /// <summary>
        ///     DependencyProperty for IsLoading
        /// </summary>
        public static readonly DependencyProperty IsLoadingProperty;

        /// <summary>
        /// Nothing in this class reads IsLoading. TreeViewItem shares the same property through
        /// AddOwner.
        /// </summary>
        public bool IsLoading
        {
            get => Conversions.ToBoolean(GetValue(IsLoadingProperty));
            set => SetValue(IsLoadingProperty, value);
        }

        #endregion

        #region Overrides

        /// <summary>
        /// Top-level containers are this library's TreeViewItem, so the container overrides in that
        /// class apply to every level. PrepareContainer is never called for these, so they keep
        /// Level 0.
        /// </summary>
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new TreeViewItem();
        }

        /// <summary>
        /// Only this library's TreeViewItem counts as its own container. A plain
        /// System.Windows.Controls.TreeViewItem item gets wrapped.
        /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is TreeViewItem;
        }

        /// <summary>
        /// The base call runs first so the SelectedItemChanged event is raised. The new item is
        /// then copied into SelectedItem under the guard, which stops OnSelectedItemUpdated from
        /// searching again and lets the two-way binding update its source.
        /// </summary>
        protected override void OnSelectedItemChanged(RoutedPropertyChangedEventArgs<object> e)
        {
            base.OnSelectedItemChanged(e);
            if (!_IsUpdatingSelectedItem)
            {
                _IsUpdatingSelectedItem = true;
                SelectedItem = e.NewValue;
                _IsUpdatingSelectedItem = false;
            }
        }

        #endregion

        #region private methods

        /// <summary>
        /// A depth-first search that compares each container's DataContext with the item. It
        /// expands every container it enters so that children get generated, realizes each child,
        /// recurses into it, and collapses children whose subtree did not hold the item. On
        /// success, only the path to the found item stays expanded.
        /// </summary>
        private TreeViewItem GetTreeViewItem(System.Windows.Controls.ItemsControl container, object item)
        {
            if (container != null)
            {
                // Both operands are typed as object, so this is a reference comparison. A boxed 5
                // does not match a different boxed 5.
                if (container.DataContext == item)
                {
                    return container as TreeViewItem;
                }

                // Expand the current container
                if (container is TreeViewItem && !((TreeViewItem)container).IsExpanded)
                {
                    container.SetValue(TreeViewItem.IsExpandedProperty, true);
                }

                // The template is applied first so that its named parts exist before the presenter
                // lookup.
                container.ApplyTemplate();

                // The presenter is looked up by the template part name "ItemsHost". If that fails,
                // TreeHelper.FindChild is asked for an ItemsPresenter, and after a forced layout
                // pass it is asked once more.
                var itemsPresenter = (ItemsPresenter)container.Template?.FindName("ItemsHost", container);
                if (itemsPresenter != null)
                {
                    itemsPresenter.ApplyTemplate();
                }
                else
                {
                    itemsPresenter = TreeHelper.FindChild<ItemsPresenter>(container, null);
                    if (itemsPresenter == null)
                    {
                        // A container that was only just expanded may not have been measured yet.
                        // UpdateLayout builds its visual tree so the second lookup can succeed.
                        container.UpdateLayout();

                        itemsPresenter = TreeHelper.FindChild<ItemsPresenter>(container, null);
                    }
                }

                // Relies on the presenter's first visual child being the items panel. If no
                // presenter was found, or its panel is not built yet, this branch is not searched.
                if (itemsPresenter == null || System.Windows.Media.VisualTreeHelper.GetChildrenCount(itemsPresenter) == 0)
                {
                    return null;
                }

                var itemsHostPanel = (Panel)System.Windows.Media.VisualTreeHelper.GetChild(itemsPresenter, 0);
                var children = itemsHostPanel.Children;
                // When the panel is a TreeViewPanel, its index-based BringIntoView runs before the
                // container is requested, so a container not yet generated can be created first.
                // In the other branch ContainerFromIndex may return null, and that child is then
                // skipped.
                var tvp = itemsHostPanel as TreeViewPanel;

                // Search thru items to find child
                var count = container.Items.Count;
                // Loops from 0 to count - 1 inclusive, so an empty container runs no iterations.
                for (var i = 0; i <= count - 1; i++)
                {
                    TreeViewItem subContainer;

                    if (tvp != null)
                    {
                        tvp.BringIntoView(i);
                        subContainer = (TreeViewItem)container.ItemContainerGenerator.ContainerFromIndex(i);
                    }
                    else
                    {
                        subContainer = (TreeViewItem)container.ItemContainerGenerator.ContainerFromIndex(i);
                        subContainer?.BringIntoView();
                    }

                    if (subContainer != null)
                    {
                        // Search the next level for the object.
                        var resultContainer = GetTreeViewItem(subContainer, item);
                        if (resultContainer != null)
                        {
                            return resultContainer;
                        }
                        else
                        {
                            // Its not in this values hierarchy - collapse it
                            subContainer.IsExpanded = false;
                        }
                    }
                }
            }

            // Reached when the container is null or when no child subtree holds the item.
            return null;
        }

        #endregion
    }
}
