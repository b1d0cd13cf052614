/*
 * Shows a breadcrumb trail as a ListBox whose item containers are BreadCrumbViewItem elements,
 * plus a root item taken from the control template. Clicks bubble up from any item as Click routed
 * events. Clicking the root clears the selection, and any click runs Command. Whenever the items
 * change, the current marker moves to the last container, or to the root when there are no items.
 * The host manager is reattached each time the template is applied, and OnItemsChanged reads its
 * children.
 */
using System;
using System.Collections.Specialized;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Microsoft.VisualBasic.CompilerServices;
using ixdeMex.Framework.WPF.Controls.Helpers;

namespace ixdeMex.Framework.WPF.Controls
{
public class BreadCrumbView : ListBox
{
    public static readonly DependencyProperty RootTitleProperty = DependencyProperty.Register("RootTitle", typeof(string), typeof(BreadCrumbView), new FrameworkPropertyMetadata());
    public static readonly DependencyProperty CommandProperty = DependencyProperty.Register("Command", typeof(ICommand), typeof(BreadCrumbView), new FrameworkPropertyMetadata());
    private BreadCrumbViewItem _RootElement;
    private readonly ItemsHostManager _HostManager;
    static BreadCrumbView()
    {
        System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(BreadCrumbView), new FrameworkPropertyMetadata(typeof(BreadCrumbView)));
    }

    public BreadCrumbView()
    {
        _HostManager = new ItemsHostManager();
        // One handler on the view catches the bubbling Click of every item container and of the
        // root item in the template.
        this.AddHandler(BreadCrumbViewItem.ClickEvent, new RoutedEventHandler(OnBreadCrumbViewItemClick));
    }

    private void OnBreadCrumbViewItemClick(Object sender, RoutedEventArgs e)
    {
        // The root has no data item of its own, so clearing SelectedItem leaves no segment
        // selected. Command then runs with a null parameter for a click on any item.
        if (((BreadCrumbViewItem)e.OriginalSource).Type == BreadCrumbType.Root)
            this.SelectedItem = null;
        if (Command != null)
            CommandHelper.ExecuteCommand(this, Command, null);
    }

    public string RootTitle
    {
        get
        {
            return Conversions.ToString(GetValue(RootTitleProperty));
        }
        set
        {
            SetValue(RootTitleProperty, value);
        }
    }

    public ICommand Command
    {
        get
        {
            return (ICommand)GetValue(CommandProperty);
        }
        set
        {
            SetValue(CommandProperty, value);
        }
    }

    public override void OnApplyTemplate()
    {
        base.OnApplyTemplate();
        // Detaching first means a reapplied template does not leave the manager bound to the old
        // items host.
        _HostManager.Detach();
        // The root is searched for in the applied template by its Type, not by name, and stays
        // null if the template has none.
        _RootElement = TreeHelper.FindChild<BreadCrumbViewItem>(this, x => x.Type == BreadCrumbType.Root);
        _HostManager.Attach(this);
    }

    protected override DependencyObject GetContainerForItemOverride()
    {
        return new BreadCrumbViewItem();
    }

    protected override bool IsItemItsOwnContainerOverride(object item)
    {
        return item is BreadCrumbViewItem;
    }

    protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e)
    {
        base.OnItemsChanged(e);
        if (_RootElement != null)
            _RootElement.IsCurrent = !this.HasItems;
        // The counter is one-based so that it can be compared with Items.Count. With 3 items,
        // children 1 and 2 get false and child 3 gets true.
        int i = 1;
        foreach (BreadCrumbViewItem item in _HostManager.GetChildren<BreadCrumbViewItem>(null))
        {
            item.IsCurrent = i == this.Items.Count;
            checked
            {
                ++i;
            }
        }
    }
}
}
