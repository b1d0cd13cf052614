' Builds a trend line from another series' points and keeps it current. The constructor wires Rx
' streams so that Type, Axis, Period or source edits each start a new calculation, and Switch
' discards the result of any older run. Small inputs are computed inline over the live collection.
' From 1000 points on, a copy is computed on the thread pool. Average types replace the chosen
' axis value of every source point with an average, while Linear fits a least-squares line and
' emits only its two end points. Results fill an internal DataPointCollection exposed read-only,
' whose ranges, along with the source's loading and error state, are mirrored onto this series.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports System.Threading
Imports System.Threading.Tasks
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM
Imports DynamicData.Binding

Namespace Charting
    ''' <summary>
    ''' Trend line drawn from another series' points. It is recalculated when Type or Axis changes, when the
    ''' source collection changes, and when Period changes while the type uses a period. Results are
    ''' copied into Points on the given scheduler.
    ''' </summary>
    Public Class TrendLineSeries
        Inherits LineSeriesBase
        Implements ISubSeries

        ''' <summary>
        ''' Source point count at or above which a calculation moves to Task.Run and works on a
        ''' copied list instead of the live collection.
        ''' </summary>
        Private ReadOnly _MinPointCountForAsync As Integer = 1000

        Public Sub New(source As IDataPointSeries, Optional scheduler As IScheduler = Nothing)
            MyBase.New()
            If source Is Nothing Then Throw New ArgumentNullException(NameOf(source))
            Me._Source = source
            ' Points is a read-only view over the internal collection, so consumers see every
            ' repopulation but cannot edit it.
            Me._Points = New ReadOnlyObservableCollection(Of DataPoint)(CType(Me._ActualPointsInternal, ObservableCollection(Of DataPoint)))
            Me._SourcePoints = source.Points
            ' Keeps this series' XRange and YRange in step with the computed points; False skips
            ' the initial value, so the ranges follow only later changes.
            Me._ActualPointsInternal.WhenValueChanged(Function(x) x.XRange, False).Subscribe(Sub() XRange = Me._ActualPointsInternal.XRange)
            Me._ActualPointsInternal.WhenValueChanged(Function(x) x.YRange, False).Subscribe(Sub() YRange = Me._ActualPointsInternal.YRange)
            ' The Type stream emits its current value on subscription, so IsAverage, HasPeriod and
            ' SupportsMarkers are set here before the first calculation is queued.
            Dim typeChanged = Me.WhenValueChanged(Function(x) x.Type, True)
            typeChanged.Subscribe(Sub(x) UpdateTypeProperties())
            ' With the default scheduler, results are applied on the thread that delivers them,
            ' which for runs on Task.Run is a thread-pool thread.
            If scheduler Is Nothing Then scheduler = CurrentThreadScheduler.Instance
            Dim collectionChanged As IObservable(Of Unit)
            ' Only a source collection that raises change notifications triggers recalculation on
            ' edits; otherwise the empty stream leaves recalculation to property changes alone.
            If TypeOf source.Points Is INotifyCollectionChanged Then
                collectionChanged = CType(source.Points, INotifyCollectionChanged).WhenCollectionChanged(False).ToUnit()
            Else
                collectionChanged = Observable.Empty(Of Unit)()
            End If
            Dim axisChanged = Me.WhenValueChanged(Function(x) x.Axis, False).ToUnit()
            Dim recalculate = Observable.Merge(typeChanged.ToUnit(), collectionChanged, axisChanged)
            ' Period edits matter only for windowed averages, so they pass only while HasPeriod is
            ' True; CumulativeAverage and Linear ignore them.
            Dim periodChanged = Me.WhenPropertyChanged(Function(x) x.Period, True).Where(Function(__) HasPeriod).ToUnit()
            ' The Type stream, the Period stream and StartWithUnit can each emit on subscription,
            ' so several runs may start at once and only the last survives Switch.
            Dim recalculateOrPeriodChanged = Observable.Merge(recalculate, periodChanged).StartWithUnit()
            ' Each trigger starts a new FromAsync calculation, and Switch unsubscribes the
            ' previous one, which cancels its token, so only the newest result reaches the
            ' collection.
            Dim reload = recalculateOrPeriodChanged.Select(Function(__) Observable.FromAsync(Function(ct) CalculatePointsAsync(SourcePoints, ct))).Switch()
            ' A Nothing result from a cancelled run, from fewer than two points for Linear, or
            ' from a type mismatch leaves the previous points in place.
            reload.Where(Function(x) x IsNot Nothing).ObserveOn(scheduler).Subscribe(Sub(x) x.PopulateCollection(DirectCast(Me._ActualPointsInternal, IObservableCollection(Of DataPoint))))
            ' Loading and error state are mirrored only from sources that implement
            ' ILoadableSeries, and their current values are copied at once.
            If TypeOf source Is ILoadableSeries Then
                Dim loadableSource = CType(source, ILoadableSeries)
                loadableSource.WhenValueChanged(Function(x) x.IsLoading, True).Subscribe(Sub(x) IsLoading = x)
                loadableSource.WhenValueChanged(Function(x) x.ErrorMessage, True).Subscribe(Sub(x) ErrorMessage = x)
            End If

        End Sub

        Public ReadOnly Property Source As ISeries Implements ISubSeries.Source
            Get
                Return Me._Source
            End Get
        End Property
        Private ReadOnly _Source As IDataPointSeries
        Protected ReadOnly Property SourcePoints As IReadOnlyCollection(Of DataPoint)
            Get
                Return Me._SourcePoints
            End Get
        End Property
        Private ReadOnly _SourcePoints As IReadOnlyCollection(Of DataPoint)

        Public ReadOnly Property Points As ReadOnlyObservableCollection(Of DataPoint)
            Get
                Return Me._Points
            End Get
        End Property
        Private ReadOnly _Points As ReadOnlyObservableCollection(Of DataPoint)
        Private ReadOnly _ActualPointsInternal As New DataPointCollection()
        Protected Overrides ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint)
            Get
                Return Me.Points
            End Get
        End Property

        Public Property Type As TrendLineType
            Get
                Return Me._Type
            End Get
            Set(value As TrendLineType)
                Me.SetValue(Me._Type, value, Nothing, "Type", False)
            End Set
        End Property
        Private _Type As TrendLineType = TrendLineType.SimpleAverage

        Public Property Period As Integer
            Get
                Return Me._Period
            End Get
            Set(value As Integer)
                Me.SetValue(Me._Period, value, Nothing, "Period", False)
            End Set
        End Property
        Private _Period As Integer = 5

        Public Property Axis As TrendLineAxis
            Get
                Return Me._Axis
            End Get
            Set(value As TrendLineAxis)
                Me.SetValue(Me._Axis, value, Nothing, "Axis", False)
            End Set
        End Property
        Private _Axis As TrendLineAxis = TrendLineAxis.YAxis

        Public Property IsAverage As Boolean
            Get
                Return Me._IsAverage
            End Get
            Private Set(value As Boolean)
                Me.SetValue(Me._IsAverage, value, Nothing, "IsAverage", False)
            End Set
        End Property
        Private _IsAverage As Boolean

        Public Property HasPeriod As Boolean
            Get
                Return Me._HasPeriod
            End Get
            Private Set(value As Boolean)
                Me.SetValue(Me._HasPeriod, value, Nothing, "HasPeriod", False)
            End Set
        End Property
        Private _HasPeriod As Boolean

        Public Property SupportsMarkers As Boolean
            Get
                Return Me._SupportsMarkers
            End Get
            Private Set(value As Boolean)
                Me.SetValue(Me._SupportsMarkers, value, Nothing, "SupportsMarkers", False)
            End Set
        End Property
        Private _SupportsMarkers As Boolean

        ''' <summary>
        ''' IsAverage holds for the five average kinds, HasPeriod for those kinds except
        ''' CumulativeAverage, and SupportsMarkers for every type but Linear.
        ''' </summary>
        Private Sub UpdateTypeProperties()
            Me.IsAverage = Me.Type = TrendLineType.CumulativeAverage _
                OrElse Me.Type = TrendLineType.ExponentialAverage _
                OrElse Me.Type = TrendLineType.ModifiedAverage _
                OrElse Me.Type = TrendLineType.SimpleAverage _
                OrElse Me.Type = TrendLineType.WeightedAverage
            Me.HasPeriod = Me.Type = TrendLineType.ExponentialAverage _
                OrElse Me.Type = TrendLineType.ModifiedAverage _
                OrElse Me.Type = TrendLineType.SimpleAverage _
                OrElse Me.Type = TrendLineType.WeightedAverage
            Me.SupportsMarkers = Not (Me.Type = TrendLineType.Linear)
        End Sub

        ''' <summary>
        ''' Reads Axis and Period now, so later edits do not reach a run already started, and treats
        ''' a Period below 1 as 1. With 1000 or more source points it copies them and runs the
        ''' calculation on the thread pool. With fewer it computes synchronously and returns an
        ''' already-completed task.
        ''' </summary>
        Private Function CalculatePointsAsync(inputPoints As IReadOnlyCollection(Of DataPoint), cancelToken As CancellationToken) As Task(Of IEnumerable(Of DataPoint))
            Dim async = Me.SourcePoints.Count >= Me._MinPointCountForAsync
            Dim calculatePoints As Func(Of IEnumerable(Of DataPoint))
            Dim trendAxis = Me.Axis
            ' The copy keeps the background run from iterating the source collection while it is
            ' being edited.
            Dim refSource = If(async, New List(Of DataPoint)(Me.SourcePoints), Me.SourcePoints)
            If Me.IsAverage Then
                Dim actualPeriod = If(Me.Period < 1, 1, Me.Period)
                calculatePoints = Function() CalculateAveragePoints(trendAxis, actualPeriod, refSource, cancelToken)
            ElseIf Me.Type = TrendLineType.Linear Then
                calculatePoints = Function() CalculateLinearPoints(trendAxis, refSource, cancelToken)
            Else
                Throw New NotSupportedException()
            End If
            Dim p As Task(Of IEnumerable(Of DataPoint))
            If async Then
                p = Task.Run(Of IEnumerable(Of DataPoint))(calculatePoints)
            Else
                p = Task.FromResult(calculatePoints())
            End If
            Return p
        End Function

        ''' <summary>
        ''' Projects the chosen axis to numbers, averages them with the matching TrendCalculators
        ''' method, then pairs each source point in order with the next average, replacing only that
        ''' axis value. For example, on the Y axis, if the calculator yields 2, 3, 4 for points
        ''' (0,1), (1,3), (2,5), the result is (0,2), (1,3), (2,4). A cancelled run returns Nothing
        ''' rather than a partial list.
        ''' </summary>
        Private Function CalculateAveragePoints(trendAxis As TrendLineAxis, periodLength As Integer, dataPoints As IReadOnlyCollection(Of DataPoint), cancelToken As CancellationToken) As IEnumerable(Of DataPoint)
            Dim numbers As IEnumerable(Of Double)
            If trendAxis = TrendLineAxis.XAxis Then
                numbers = dataPoints.Select(Function(x) x.X)
            Else
                numbers = dataPoints.Select(Function(x) x.Y)
            End If
            Dim averages As IEnumerable(Of Double) = Nothing
            ' Type is read here at run time rather than captured, so a run can meet a type
            ' different from the one that started it.
            Select Case Me.Type
                Case TrendLineType.CumulativeAverage
                    averages = TrendCalculators.CMA(numbers)
                Case TrendLineType.ExponentialAverage
                    averages = TrendCalculators.EMA(numbers, periodLength)
                Case TrendLineType.ModifiedAverage
                    averages = TrendCalculators.MMA(numbers, periodLength)
                Case TrendLineType.SimpleAverage
                    averages = TrendCalculators.SMA(numbers, periodLength)
                Case TrendLineType.WeightedAverage
                    averages = TrendCalculators.WMA(numbers, periodLength)
                Case Else
                    ' Type changed to a non-average type after this run started; a newer run replaces it.
                    Return Nothing
            End Select
            Dim result As New List(Of DataPoint)()
            ' The enumerator is advanced in lockstep with dataPoints, one average per source
            ' point.
            Using enumerator = averages.GetEnumerator()
                For Each pt In dataPoints
                    enumerator.MoveNext()
                    Dim avg = enumerator.Current
                    Dim newPoint As DataPoint = If(trendAxis = TrendLineAxis.XAxis, New DataPoint(avg, pt.Y, Nothing), New DataPoint(pt.X, avg, Nothing))
                    If cancelToken.IsCancellationRequested Then Return Nothing
                    result.Add(newPoint)
                Next
            End Using
            Return result
        End Function

        ''' <summary>
        ''' Fits y = m·x + c by least squares and returns the line only at the first and last source
        ''' X; with fewer than two points it returns Nothing. Y is centred on its mean before
        ''' summing, and c adds yavg back. For example, (0,1), (1,3), (2,5) give yavg 3, centred Y
        ''' of -2, 0, 2, and sums x=3, y=0, xy=4, xx=5, so m=(12-0)/(15-9)=2 and c=(0-6)/3+3=1,
        ''' giving (0,1) and (2,5).
        ''' </summary>
        Private Function CalculateLinearPoints(trendAxis As TrendLineAxis, dataPoints As IReadOnlyCollection(Of DataPoint), cancelToken As CancellationToken) As IEnumerable(Of DataPoint)
            Const MINXPOINTCOUNT As Integer = 2
            Dim count = dataPoints.Count
            If count < MINXPOINTCOUNT Then Return Nothing
            Dim yavg = dataPoints.Average(Function(x) x.Y)
            Dim sumx = 0R
            Dim sumy = 0R
            Dim sumxy = 0R
            Dim sumxx = 0R
            Dim normalized = dataPoints.Select(Function(pt) New With {.X = pt.X, .Y = pt.Y - yavg})
            For Each pt In normalized
                If cancelToken.IsCancellationRequested Then Return Nothing
                sumx += pt.X
                sumy += pt.Y
                sumxy += pt.X * pt.Y
                sumxx += pt.X ^ 2
            Next
            Dim m = (count * sumxy - sumx * sumy) / (count * sumxx - sumx ^ 2)
            Dim c = ((sumy - m * sumx) / count) + yavg
            Dim y1 = m * dataPoints.First().X + c
            Dim y2 = m * dataPoints.Last().X + c
            ' The end points come from the collection's first and last elements, so the line spans
            ' the source in its stored order.
            Dim result = {New DataPoint(dataPoints.First().X, y1, Nothing), New DataPoint(dataPoints.Last().X, y2, Nothing)}
            Return result
        End Function
    End Class
End Namespace
