/*
 * An ItemsControl that wraps each item in a SeriesView container, binds the item to that
 * container's Series property and points the container's Owner back at this presenter, undoing
 * both when the container is cleared. It keeps a read-only HasData flag that is true when any item
 * implementing ISeriesHasData reports HasData. The flag is recomputed whenever the item collection
 * changes and whenever a SeriesUpdated routed event with the EndUpdating action reaches this
 * control.
 */
using System.Collections.Specialized;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls;

public class SeriesPresenter : ItemsControl
{
    private static readonly DependencyPropertyKey HasDataPropertyKey =
        DependencyProperty.RegisterReadOnly(nameof(HasData), typeof(bool), typeof(SeriesPresenter), new FrameworkPropertyMetadata(false));

    public static readonly DependencyProperty HasDataProperty = HasDataPropertyKey.DependencyProperty;

    public bool HasData
    {
        get => (bool)GetValue(HasDataProperty);
        private set => SetValue(HasDataPropertyKey, value);
    }

    static SeriesPresenter()
    {
        DefaultStyleKeyProperty.OverrideMetadata(typeof(SeriesPresenter), new FrameworkPropertyMetadata(typeof(SeriesPresenter)));
    }

    public SeriesPresenter()
    {
        // Hooked in the constructor so update notifications from any container reaching this
        // presenter can trigger a recheck of HasData.
        AddHandler(SeriesView.SeriesUpdatedEvent, new SeriesUpdatedRoutedEventHandler(OnSeriesUpdated));
    }

    protected override DependencyObject GetContainerForItemOverride()
    {
        return new SeriesView();
    }

    protected override bool IsItemItsOwnContainerOverride(object item)
    {
        // Items that are already SeriesView instances are used as their own containers instead of
        // being wrapped.
        return item is SeriesView;
    }

    protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
    {
        base.PrepareContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));

        var container = (SeriesView)element;
        container.Owner = this;
        // A binding with only a Source and no path makes Series take the item object itself.
        _ = BindingOperations.SetBinding(element, SeriesView.SeriesProperty, new Binding { Source = RuntimeHelpers.GetObjectValue(item) });
    }

    protected override void ClearContainerForItemOverride(DependencyObject element, object item)
    {
        base.ClearContainerForItemOverride(element, RuntimeHelpers.GetObjectValue(item));

        var container = (SeriesView)element;
        container.Owner = null;
        // Clearing Owner and the Series binding keeps a reused or discarded container from holding
        // on to its old item.
        BindingOperations.ClearBinding(element, SeriesView.SeriesProperty);
    }

    private void OnSeriesUpdated(object sender, SeriesUpdatedRoutedEventArgs e)
    {
        // Other actions are ignored, so the recount happens once per finished update.
        if (e.Action == SeriesAction.EndUpdating)
        {
            UpdateHasData();
        }
    }

    private void UpdateHasData()
    {
        // Checks the items, not their containers; items without ISeriesHasData count as having no
        // data, and an empty list gives false.
        HasData = Items.OfType<ISeriesHasData>().Any(x => x.HasData);
    }

    protected override void OnItemsChanged(NotifyCollectionChangedEventArgs e)
    {
        base.OnItemsChanged(e);

        UpdateHasData();
    }
}
