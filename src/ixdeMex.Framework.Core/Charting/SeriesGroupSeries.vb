' Groups child chart series into one series whose X and Y ranges combine the children's ranges and
' whose axes are pushed down to the children. Init wires three subscriptions on the children
' collection. Two of them recompute a combined range whenever the collection changes or any
' range-bearing child reports a range change, storing it through the private setters. The third
' reassigns the group's axes to the children whenever the collection or the group's own XAxis or
' YAxis changes.
Imports System.Reactive
Imports System.Reactive.Linq
Imports DynamicData.Binding
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting
Public Class SeriesGroupSeries
    Inherits XYAxisSeries
    Implements ISeriesGroupSeries, ISeriesHasData

    Private _XRange As DataRange
    Private _YRange As DataRange

    Public Sub New()
        _Series = New ObservableCollectionExtended(Of ISeries)()
        ' Init must run after _Series is assigned, because every subscription it creates reads
        ' Series.
        Init()
    End Sub

    Public Sub New(series As IEnumerable(Of ISeries))
        _Series = New ObservableCollectionExtended(Of ISeries)(series)
        Init()
    End Sub

    Public ReadOnly Property Series As ObservableCollectionExtended(Of ISeries)

    Private ReadOnly Property ISeriesGroupSeries_Series As IObservableCollection(Of ISeries) Implements ISeriesGroupSeries.Series
        Get
            Return Series
        End Get
    End Property

    Public ReadOnly Property HasData As Boolean Implements ISeriesHasData.HasData
        Get
            ' True when at least one child reports data. Children that do not implement
            ' ISeriesHasData are ignored, so an empty group yields False.
            Return Series.OfType(Of ISeriesHasData).Any(Function(x) x.HasData)
        End Get
    End Property

    Public Property XRange As DataRange Implements IXYAxisRangeSeries.XRange
        Get
            Return _XRange
        End Get
        Private Set(value As DataRange)
            Me.SetValue(_XRange, value, Nothing, "XRange", False)
        End Set
    End Property

    Public Property YRange As DataRange Implements IXYAxisRangeSeries.YRange
        Get
            Return _YRange
        End Get
        Private Set(value As DataRange)
            Me.SetValue(_YRange, value, Nothing, "YRange", False)
        End Set
    End Property

    Private Sub Init()
        ' Each of the three pipelines below subscribes to this stream separately.
        Dim seriesChanged = Series.WhenCollectionChanged(True)

        ' Child range changes are merged with the collection-change stream itself, so adding or
        ' removing a child also recomputes the range.
        seriesChanged.
                Select(Function(__)
                           Return Series.
                            OfType(Of IXYAxisRangeSeries).
                            Select(Function(x) x.WhenValueChanged(Function(y) y.XRange, False)).
                            Merge().
                            ToUnit()
                       End Function).
                Switch().
                Merge(seriesChanged.ToUnit()).
            Select(Function(__)
                       ' Recomputes from the XRange of every current child, not only from the one
                       ' that changed.
                       Return Series.
                        OfType(Of IXYAxisRangeSeries).
                        Select(Function(x) x.XRange).
                        Combine()
                   End Function).Subscribe(Sub(x) XRange = x)

        ' Mirrors the X range pipeline above for YRange.
        seriesChanged.
                Select(Function(__)
                           Return Series.
                            OfType(Of IXYAxisRangeSeries).
                            Select(Function(x) x.WhenValueChanged(Function(y) y.YRange, False)).
                            Merge().
                            ToUnit()
                       End Function).
                Switch().
                Merge(seriesChanged.ToUnit()).
            Select(Function(__)
                       Return Series.
                        OfType(Of IXYAxisRangeSeries).
                        Select(Function(x) x.YRange).
                        Combine()
                   End Function).Subscribe(Sub(x) YRange = x)

        ' Children added later receive the group's axes, and changing the group's axes updates
        ' every child that has axes.
        seriesChanged.ToUnit().
            Merge(Me.WhenValueChanged(Function(x) x.XAxis, False).ToUnit()).
            Merge(Me.WhenValueChanged(Function(x) x.YAxis, False).ToUnit()).
            Subscribe(Sub() UpdateAxes())
    End Sub

    Private Sub UpdateAxes()
        For Each childSeries In Series.OfType(Of IXYAxisSeries)
            childSeries.XAxis = XAxis
            childSeries.YAxis = YAxis
        Next
    End Sub

End Class
End Namespace
