/*
 * Acts as the container for each BreadCrumbView entry. On mouse-up it raises a bubbling Click that
 * the enclosing view handles to update selection and run its command. IsCurrent is set from
 * outside by the view to mark the last crumb. Type tells the view whether an item is the root or a
 * normal segment. The default style key is overridden so that a theme style for this type applies.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
public class BreadCrumbViewItem : ListBoxItem
{
    /// <summary>
    /// Bubble routing lets the ancestor BreadCrumbView receive the event through AddHandler without
    /// subscribing to each item.
    /// </summary>
    public static readonly RoutedEvent ClickEvent = EventManager.RegisterRoutedEvent("Click", RoutingStrategy.Bubble, typeof(RoutedEventHandler), typeof(BreadCrumbViewItem));
    /// <summary>
    /// The view writes this value in OnItemsChanged, so values set directly are overwritten on the
    /// next item change.
    /// </summary>
    public static readonly DependencyProperty IsCurrentProperty = DependencyProperty.Register("IsCurrent", typeof(bool), typeof(BreadCrumbViewItem), new FrameworkPropertyMetadata(false));
    public static readonly DependencyProperty SeparatorPaddingProperty = DependencyProperty.Register("SeparatorPadding", typeof(Thickness), typeof(BreadCrumbViewItem), new FrameworkPropertyMetadata(new Thickness()));
    /// <summary>
    /// New containers default to Segment. The view treats only an item marked Root as the root
    /// element.
    /// </summary>
    public static readonly DependencyProperty TypeProperty = DependencyProperty.Register("Type", typeof(BreadCrumbType), typeof(BreadCrumbViewItem), new FrameworkPropertyMetadata(BreadCrumbType.Segment));

    static BreadCrumbViewItem()
    {
        System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(BreadCrumbViewItem), new FrameworkPropertyMetadata(typeof(BreadCrumbViewItem)));
    }

    public event RoutedEventHandler Click
    {
        add
        {
            AddHandler(ClickEvent, value);
        }
        remove
        {
            RemoveHandler(ClickEvent, value);
        }
    }

    private void raise_Click(object sender, RoutedEventArgs e)
    {
        RaiseEvent(e);
    }

    public bool IsCurrent
    {
        get
        {
            return Conversions.ToBoolean(GetValue(IsCurrentProperty));
        }
        set
        {
            SetValue(IsCurrentProperty, value);
        }
    }

    public Thickness SeparatorPadding
    {
        get
        {
            return (Thickness)GetValue(SeparatorPaddingProperty);
        }
        set
        {
            SetValue(SeparatorPaddingProperty, value);
        }
    }

    public BreadCrumbType Type
    {
        get
        {
            return (BreadCrumbType)GetValue(TypeProperty);
        }
        set
        {
            SetValue(TypeProperty, value);
        }
    }

    protected override void OnMouseUp(MouseButtonEventArgs e)
    {
        base.OnMouseUp(e);
        // Any mouse button release raises Click, because no button is checked. This item is the
        // source, and the view reads it back as OriginalSource.
        RoutedEventArgs args = new RoutedEventArgs(ClickEvent, this);
        RaiseEvent(args);
    }
}
}
