/*
 * Shows one chart series as a panel of drawing elements: setting Series rebuilds the children,
 * turning a line, linear bar or scatter series into one element each and expanding group series
 * recursively. For series with axes, private X and Y axis properties are bound to the series'
 * XAxis and YAxis. Changes to an axis's CurrentExtents or IsInverted are passed to every
 * SeriesElementBase child through OnAxisUpdated. A group's sub-series collection is watched, and
 * any change to it rebuilds all children. Hovering raises the view's z-index over its siblings.
 */
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls;

public class SeriesView : Panel
{
    public static readonly RoutedEvent SeriesUpdatedEvent = EventManager.RegisterRoutedEvent("SeriesUpdated", RoutingStrategy.Bubble, typeof(SeriesUpdatedRoutedEventHandler), typeof(SeriesView));

    public event SeriesUpdatedRoutedEventHandler SeriesUpdated
    {
        add
        {
            AddHandler(SeriesUpdatedEvent, value);
        }
        remove
        {
            RemoveHandler(SeriesUpdatedEvent, value);
        }
    }

    private void RaiseSeriesUpdated(object sender, SeriesUpdatedRoutedEventArgs e)
    {
        RaiseEvent(e);
    }

    /// <summary>
    /// While true, ResetSeries does nothing; OnSeriesChanged sets it only after its own rebuild,
    /// around the binding and subscription steps.
    /// </summary>
    private bool _SuppressUpdate;
    private SeriesPresenter _Owner;

    public SeriesView()
    {
    }

    internal SeriesPresenter Owner
    {
        get
        {
            return _Owner;
        }

        set
        {
            _Owner = value;
        }
    }

    /// <summary>
    /// These are set only through bindings to the series. Their change callbacks move the
    /// property-change subscription from the old axis to the new one.
    /// </summary>
    private static readonly DependencyProperty XAxisProperty = DependencyProperty.Register("_XAxis", typeof(IAxis), typeof(SeriesView), new FrameworkPropertyMetadata(null, (d, e) => ((SeriesView)d).OnXAxisChanged((IAxis)e.OldValue, (IAxis)e.NewValue)));
    private static readonly DependencyProperty YAxisProperty = DependencyProperty.Register("_YAxis", typeof(IAxis), typeof(SeriesView), new FrameworkPropertyMetadata(null, (d, e) => ((SeriesView)d).OnYAxisChanged((IAxis)e.OldValue, (IAxis)e.NewValue)));
    public static readonly DependencyProperty SeriesProperty = DependencyProperty.Register("Series", typeof(ISeries), typeof(SeriesView), new FrameworkPropertyMetadata(null, (d, e) => ((SeriesView)d).OnSeriesChanged((ISeries)e.OldValue, (ISeries)e.NewValue)));

    protected virtual void OnXAxisChanged(IAxis oldValue, IAxis newValue)
    {
        if (oldValue is not null)
        {
            // An empty property name subscribes to every property change of the axis through a
            // weak event, so OnAxisPropertyChanged has to filter by name.
            PropertyChangedEventManager.RemoveHandler(oldValue, OnAxisPropertyChanged, string.Empty);
        }

        if (newValue is not null)
        {
            PropertyChangedEventManager.AddHandler(newValue, OnAxisPropertyChanged, string.Empty);
        }
    }

    protected virtual void OnYAxisChanged(IAxis oldValue, IAxis newValue)
    {
        if (oldValue is not null)
        {
            PropertyChangedEventManager.RemoveHandler(oldValue, OnAxisPropertyChanged, string.Empty);
        }

        if (newValue is not null)
        {
            PropertyChangedEventManager.AddHandler(newValue, OnAxisPropertyChanged, string.Empty);
        }
    }

    public ISeries Series
    {
        get
        {
            return (ISeries)GetValue(SeriesProperty);
        }

        set
        {
            SetValue(SeriesProperty, value);
        }
    }

    protected virtual void OnSeriesChanged(ISeries oldValue, ISeries newValue)
    {
        BindingOperations.ClearBinding(this, XAxisProperty);

        if (oldValue is ISeriesGroupSeries)
        {
            // Unsubscribe from the previous group, so its later collection changes no longer
            // rebuild this view.
            CollectionChangedEventManager.RemoveHandler(((ISeriesGroupSeries)oldValue).Series, OnSubSeriesCollectionChanged);
        }

        // Inside this callback Series already holds newValue, so the rebuild uses the new series;
        // a null series leaves no children.
        ResetSeries();
        _SuppressUpdate = true;

        if (newValue is IXYAxisSeries)
        {
            BindingOperations.SetBinding(this, SeriesView.XAxisProperty, new Binding("XAxis") { Source = newValue });
            BindingOperations.SetBinding(this, SeriesView.YAxisProperty, new Binding("YAxis") { Source = newValue });
        }

        if (newValue is ISeriesGroupSeries)
        {
            // Any add, remove or reset in the group's sub-series list clears and rebuilds every
            // child, not just the affected one.
            CollectionChangedEventManager.AddHandler(((ISeriesGroupSeries)newValue).Series, OnSubSeriesCollectionChanged);
        }

        _SuppressUpdate = false;
    }

    private void OnSubSeriesCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
        ResetSeries();
    }

    protected override void OnMouseEnter(MouseEventArgs e)
    {
        base.OnMouseEnter(e);
        // A z-index of 10 draws the hovered view above siblings at the default 0; leaving restores
        // 0.
        SetValue(Panel.ZIndexProperty, 10);
    }

    protected override void OnMouseLeave(MouseEventArgs e)
    {
        base.OnMouseLeave(e);
        SetValue(Panel.ZIndexProperty, 0);
    }

    private void OnAxisPropertyChanged(object sender, PropertyChangedEventArgs e)
    {
        switch (e.PropertyName)
        {
            // Only extent or inversion changes reach the children; all other axis properties are
            // ignored.
            case "CurrentExtents":
            case "IsInverted":
                {
                    AxisUpdated();
                    break;
                }
        }
    }

    protected override Size ArrangeOverride(Size arrangeSize)
    {
        foreach (UIElement element in InternalChildren.OfType<UIElement>())
        {
            // Every child gets the full rect at the origin, so the elements of a group overlay in
            // one shared plot area.
            element.Arrange(new Rect(arrangeSize));
        }
        return arrangeSize;
    }

    private void AxisUpdated()
    {
        foreach (SeriesElementBase child in InternalChildren.OfType<SeriesElementBase>())
        {
            child.OnAxisUpdated();
        }
    }

    private void ResetSeries()
    {
        if (!_SuppressUpdate)
        {
            Children.Clear();
            AddSeriesElement(Series);
        }
    }

    /// <summary>
    /// Interfaces are tested in this order, so a series implementing several of them gets the first
    /// match, and unknown types add nothing. Example: a group holding a line series and a group of
    /// two scatter series yields three children, flattened into this one panel.
    /// </summary>
    private void AddSeriesElement(ISeries series)
    {
        if (series is ILineSeries)
        {
            var elem = new LineSeriesElement((ILineSeries)series);
            Children.Add(elem);
        } else if (series is ILinearBarSeries)
        {
            var elem = new LinearBarSeriesElement((ILinearBarSeries)series);
            Children.Add(elem);
        } else if (series is ISeriesGroupSeries)
        {
            var groups = (ISeriesGroupSeries)series;
            foreach (var s in groups.Series)
            {
                AddSeriesElement(s);
            }
        } else if (series is IScatterSeries)
        {
            var elem = new ScatterSeriesElement((IScatterSeries)series);
            Children.Add(elem);
        }
    }
}
