' Defines chart series that hold data points. An abstract base keeps the state every series
' shares: current and selected point, axis ranges, formatters and load or error status. A line
' base adds line and marker settings, and bar, line and scatter series build on these. Each
' concrete series keeps the caller's Points as the source and rebuilds a second, internal
' collection from it through SeriesRelativeModeUtility.UpdateCollectionFromSource. That collection
' is exposed read-only as ActualPoints, and it is what IDataPointSeries_Points hands to readers.
' XRange and YRange copy that collection's ranges, and a selected point that drops out of
' ActualPoints is reset to Nothing.
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.Media
Imports ixdeMex.Framework.Core.MVVM
Imports DynamicData
Imports DynamicData.Binding

Namespace Charting
Partial Public MustInherit Class DataPointSeries : Inherits XYAxisSeries : Implements IDataPointSeries : Implements ILoadableSeries
    Implements ISeriesHasData

#Region "Properties"

    ''' <summary>
    ''' Nullable, so Nothing stands for no current point. Every settable property in these classes
    ''' writes its backing field through SetValue and passes its own property name with it.
    ''' </summary>
    Public Property CurrentPoint As DataPoint? Implements IDataPointSeries.CurrentPoint
        Get
            Return _CurrentPoint
        End Get
        Set(value As DataPoint?)
            Me.SetValue(Of DataPoint?)(_CurrentPoint, value, Nothing, "CurrentPoint", False)
        End Set
    End Property
    Private _CurrentPoint As DataPoint?

    ''' <summary>
    ''' Derived series set this back to Nothing once the point is no longer in their ActualPoints,
    ''' so it never keeps pointing at a vanished point. ScatterSeries does this in its constructor.
    ''' </summary>
    Public Property SelectedPoint As DataPoint? Implements IDataPointSeries.SelectedPoint
        Get
            Return _SelectedPoint
        End Get
        Set(value As DataPoint?)
            Me.SetValue(Of DataPoint?)(_SelectedPoint, value, Nothing, "SelectedPoint", False)
        End Set
    End Property
    Private _SelectedPoint As DataPoint?

    ''' <summary>
    ''' Derived series copy this from their internal actual-points collection, so it describes the
    ''' transformed points rather than the raw Points.
    ''' </summary>
    Protected Property XRange As DataRange Implements IXYAxisRangeSeries.XRange
        Get
            Return _XRange
        End Get
        Set(value As DataRange)
            Me.SetValue(Of DataRange)(_XRange, value, Nothing, "XRange", False)
        End Set
    End Property
    Private _XRange As DataRange

    Protected Property YRange As DataRange Implements IXYAxisRangeSeries.YRange
        Get
            Return _YRange
        End Get
        Set(value As DataRange)
            Me.SetValue(Of DataRange)(_YRange, value, Nothing, "YRange", False)
        End Set
    End Property
    Private _YRange As DataRange


    ''' <summary>
    ''' The null-conditional returns Nothing when no X axis is attached, so callers must allow for a
    ''' missing formatter.
    ''' </summary>
    Public Overridable ReadOnly Property XFormatter As Func(Of Double, String) Implements IDataPointSeries.XFormatter
        Get
            Return XAxis?.ValueFormatter
        End Get
    End Property

    ''' <summary>
    ''' Same as XFormatter: Nothing while YAxis is not set.
    ''' </summary>
    Public Overridable ReadOnly Property YFormatter As Func(Of Double, String) Implements IDataPointSeries.YFormatter
        Get
            Return YAxis?.ValueFormatter
        End Get
    End Property

    ''' <summary>
    ''' This class only stores this value and ErrorMessage below; it never sets either itself.
    ''' </summary>
    Public Property IsLoading As Boolean Implements ILoadableSeries.IsLoading
        Get
            Return _IsLoading
        End Get
        Set(value As Boolean)
            Me.SetValue(Of Boolean)(_IsLoading, value, Nothing, "IsLoading", False)
        End Set
    End Property
    Private _IsLoading As Boolean

    Public Property ErrorMessage As String Implements ILoadableSeries.ErrorMessage
        Get
            Return _ErrorMessage
        End Get
        Set(value As String)
            Me.SetValue(Of String)(_ErrorMessage, value, Nothing, "ErrorMessage", False)
        End Set
    End Property
    Private _ErrorMessage As String

#End Region
End Class

Public MustInherit Class LineSeriesBase : Inherits DataPointSeries : Implements ILineSeries

    Public Property Thickness As Double Implements ILineSeries.Thickness
        Get
            Return _Thickness
        End Get
        Set(value As Double)
            Me.SetValue(Of Double)(_Thickness, value, Nothing, "Thickness", False)
        End Set
    End Property
    Private _Thickness As Double

    Public Property Marker As MarkerType Implements IMarkerSeries.Marker
        Get
            Return _Marker
        End Get
        Set(value As MarkerType)
            Me.SetValue(Of MarkerType)(_Marker, value, Nothing, "Marker", False)
        End Set
    End Property
    Private _Marker As MarkerType

    Public Property MarkerSize As Double Implements IMarkerSeries.MarkerSize
        Get
            Return _MarkerSize
        End Get
        Set(value As Double)
            Me.SetValue(Of Double)(_MarkerSize, value, Nothing, "MarkerSize", False)
        End Set
    End Property
    Private _MarkerSize As Double

    ''' <summary>
    ''' The setter is private, so this value changes only when OnMarkerChanged recomputes it.
    ''' </summary>
    Public Property HasMarkers As Boolean
        Get
            Return _HasMarkers
        End Get
        Private Set(value As Boolean)
            Me.SetValue(Of Boolean)(_HasMarkers, value, Nothing, "HasMarkers", False)
        End Set
    End Property
    Private _HasMarkers As Boolean

    ''' <summary>
    ''' Ignores the event argument and reads the current Marker and MarkerSize instead. For example,
    ''' Circle with size 0 gives False, Circle with size 4 gives True, and None gives False at any
    ''' size.
    ''' </summary>
    Private Sub OnMarkerChanged(x As EventPattern(Of PropertyChangedEventArgs))
        HasMarkers = (Marker <> MarkerType.None AndAlso MarkerSize > 0)
    End Sub


End Class

Partial Public Class LinearBarSeries : Inherits DataPointSeries : Implements ILinearBarSeries : Implements IUpdatableDataPoints : Implements ISeriesRelativeMode
    ''' <summary>
    ''' MyClass.New runs this class's parameterless constructor first, so its setup is done before
    ''' the points are copied into Points.
    ''' </summary>
    Public Sub New(points As IEnumerable(Of DataPoint))
        MyClass.New()
        points.PopulateCollection(Me.Points)
    End Sub

    Public ReadOnly Property Points As DataPointCollection
        Get
            Return _Points
        End Get
    End Property
    Private ReadOnly _Points As DataPointCollection

    Public ReadOnly Property ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)
        Get
            Return _ActualPoints
        End Get
    End Property
    Private ReadOnly _ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)
    Private ReadOnly _ActualPointsInternal As DataPointCollection

    ''' <summary>
    ''' IUpdatableDataPoints callers get the raw, editable Points, while chart readers get
    ''' ActualPoints through IDataPointSeries_Points.
    ''' </summary>
    Private ReadOnly Property SourcePoints As IObservableCollection(Of DataPoint) Implements IUpdatableDataPoints.SourcePoints
        Get
            Return Points
        End Get
    End Property
    Protected Overrides ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint)
        Get
            Return ActualPoints
        End Get
    End Property

#Region "Styling"
    Public Property StrokeThickness As Double Implements ILinearBarSeries.StrokeThickness
        Get
            Return _StrokeThickness
        End Get
        Set(value As Double)
            Me.SetValue(Of Double)(_StrokeThickness, value, Nothing, "StrokeThickness", False)
        End Set
    End Property
    Private _StrokeThickness As Double

    Public Property StrokeColor As ArgbColor Implements ILinearBarSeries.StrokeColor
        Get
            Return _StrokeColor
        End Get
        Set(value As ArgbColor)
            Me.SetValue(Of ArgbColor)(_StrokeColor, value, Nothing, "StrokeColor", False)
        End Set
    End Property
    Private _StrokeColor As ArgbColor

#End Region

#Region "RelativeMode"

    ''' <summary>
    ''' Selects the axis on which values are made relative. The mode type is fixed to FirstPoint in
    ''' UpdateRelativeSeries, so only the axis varies for this series.
    ''' </summary>
    Public Property RelativeMode As SeriesRelativeModeAxis Implements ISeriesRelativeMode.RelativeMode
        Get
            Return _RelativeMode
        End Get
        Set(value As SeriesRelativeModeAxis)
            Me.SetValue(Of SeriesRelativeModeAxis)(_RelativeMode, value, Nothing, "RelativeMode", False)
        End Set
    End Property
    Private _RelativeMode As SeriesRelativeModeAxis

#End Region

    ''' <summary>
    ''' The Unit payload carries no data; any trigger simply recomputes the whole actual collection.
    ''' </summary>
    Private Sub OnRelativeSourceChanged(x As Reactive.Unit)
        UpdateRelativeSeries()
    End Sub

    Private Sub UpdateRelativeSeries()
        ' Rebuilds _ActualPointsInternal from Points, using the current axis and the fixed
        ' FirstPoint type.
        SeriesRelativeModeUtility.UpdateCollectionFromSource(Points, _ActualPointsInternal, RelativeMode, SeriesRelativeModeType.FirstPoint)
    End Sub

    ''' <summary>
    ''' The argument is ignored; the range is read straight from the internal collection, so XRange
    ''' follows the transformed points.
    ''' </summary>
    Private Sub OnXRangeChanged(x As PropertyValue(Of DataPointCollection, DataRange))
        XRange = _ActualPointsInternal.XRange
    End Sub


    ''' <summary>
    ''' Mirrors OnXRangeChanged for the Y axis.
    ''' </summary>
    Private Sub OnYRangeChanged(x As PropertyValue(Of DataPointCollection, DataRange))
        YRange = _ActualPointsInternal.YRange
    End Sub

End Class

''' <summary>
''' Keeps the same source and actual point pair as LinearBarSeries, with line styling taken from
''' LineSeriesBase.
''' </summary>
Public Class LineSeries : Inherits LineSeriesBase : Implements IUpdatableDataPoints : Implements ISeriesRelativeMode

#Region "DataPoints"
    Public ReadOnly Property Points As DataPointCollection
        Get
            Return _Points
        End Get
    End Property
    Private ReadOnly _Points As DataPointCollection

    Public ReadOnly Property ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)
        Get
            Return _ActualPoints
        End Get
    End Property
    Private ReadOnly _ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)
    Private ReadOnly _ActualPointsInternal As DataPointCollection

    Private ReadOnly Property SourcePoints As IObservableCollection(Of DataPoint) Implements IUpdatableDataPoints.SourcePoints
        Get
            Return Points
        End Get
    End Property
    Protected Overrides ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint)
        Get
            Return ActualPoints
        End Get
    End Property
#End Region

#Region "RelativeMode"

    Public Property RelativeMode As SeriesRelativeModeAxis Implements ISeriesRelativeMode.RelativeMode
        Get
            Return _RelativeMode
        End Get
        Set(value As SeriesRelativeModeAxis)
            Me.SetValue(Of SeriesRelativeModeAxis)(_RelativeMode, value, Nothing, "RelativeMode", False)
        End Set
    End Property
    Private _RelativeMode As SeriesRelativeModeAxis

#End Region

    Private Sub OnRelativeSourceChanged(x As Reactive.Unit)
        UpdateRelativeSeries()
    End Sub
    Private Sub UpdateRelativeSeries()
        ' As in LinearBarSeries, only the axis comes from RelativeMode and the type is always
        ' FirstPoint.
        SeriesRelativeModeUtility.UpdateCollectionFromSource(Points, _ActualPointsInternal, RelativeMode, SeriesRelativeModeType.FirstPoint)
    End Sub

    Private Sub OnXRangeChanged(x As PropertyValue(Of DataPointCollection, DataRange))
        XRange = _ActualPointsInternal.XRange
    End Sub

    Private Sub OnYRangeChanged(x As PropertyValue(Of DataPointCollection, DataRange))
        YRange = _ActualPointsInternal.YRange
    End Sub

    ''' <summary>
    ''' Returns True only when a point is selected and ActualPoints no longer contains it. With no
    ''' selection it returns False, so there is nothing to clear.
    ''' </summary>
    Private Function IsSelectedPointRemoved(x As EventNotification(Of ReadOnlyObservableCollectionEx(Of DataPoint), Specialized.NotifyCollectionChangedEventArgs)) As Boolean
        If SelectedPoint.HasValue Then
            Return Not ActualPoints.Contains(SelectedPoint.Value)
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Clears the selection without checking anything itself; the test for whether the point is
    ''' gone lives in IsSelectedPointRemoved.
    ''' </summary>
    Private Sub OnActualPointsChanged(x As EventNotification(Of ReadOnlyObservableCollectionEx(Of DataPoint), Specialized.NotifyCollectionChangedEventArgs))
        ClearSelectedPoint()
    End Sub
    Private Sub ClearSelectedPoint()
        SelectedPoint = Nothing
    End Sub
End Class

''' <summary>
''' Sets up its whole reactive pipeline in its own constructor, and lets both the relative-mode axis
''' and the relative-mode type be chosen.
''' </summary>
Public Class ScatterSeries : Inherits DataPointSeries : Implements IScatterSeries : Implements IUpdatableDataPoints
    Public Sub New(Optional points As IEnumerable(Of DataPoint) = Nothing)
        ' Field initializers have already created _ActualPointsInternal when the constructor body
        ' runs, so this read-only view wraps the same collection that every later recomputation
        ' fills.
        _ActualPoints = New ReadOnlyObservableCollectionEx(Of DataPoint)(_ActualPointsInternal)
        ' ToUnit drops each payload so the two streams can merge. An edit to Points, or a change
        ' to RelativeModeAxis or RelativeModeType, then triggers the same full rebuild.
        Dim collectionChanged = Me.Points.WhenCollectionChanged(False).ToUnit,
            propChanged = Me.WhenAnyPropertyChanged(Function(x) x.RelativeModeAxis, Function(x) x.RelativeModeType).ToUnit
        collectionChanged.Merge(propChanged) _
            .Subscribe(Sub(x) UpdateRelativeSeries())
        ' Keeps the base XRange and YRange in step with the transformed points whenever the
        ' internal collection reports a new range.
        _ActualPointsInternal.WhenPropertyChanged(Function(x) x.XRange).Subscribe(Sub(x) XRange = _ActualPointsInternal.XRange)
        _ActualPointsInternal.WhenPropertyChanged(Function(x) x.YRange).Subscribe(Sub(x) YRange = _ActualPointsInternal.YRange)
        ' After any change to ActualPoints, clears the selection only when a selected point is no
        ' longer present. Selections that still exist are kept.
        ActualPoints.WhenCollectionChanged(False).Where(Function(x) SelectedPoint.HasValue AndAlso (Not ActualPoints.Contains(SelectedPoint.Value))).Subscribe(Sub(x) ClearSelectedPoint())

        ' Runs after every subscription is in place, so the initial points pass through the
        ' pipeline and fill ActualPoints and both ranges. With Nothing the series starts empty.
        If points IsNot Nothing Then points.PopulateCollection(Me.Points)
    End Sub

#Region "DataPoints"
    Public ReadOnly Property Points As DataPointCollection
        Get
            Return _Points
        End Get
    End Property
    Private ReadOnly _Points As New DataPointCollection

    Public ReadOnly Property ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)
        Get
            Return _ActualPoints
        End Get
    End Property
    Private ReadOnly _ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)
    Private ReadOnly _ActualPointsInternal As New DataPointCollection

    Private ReadOnly Property SourcePoints As IObservableCollection(Of DataPoint) Implements IUpdatableDataPoints.SourcePoints
        Get
            Return Points
        End Get
    End Property
    Protected Overrides ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint)
        Get
            Return ActualPoints
        End Get
    End Property
#End Region

#Region "IScatterSeries and styling"
    Public Property Marker As MarkerType Implements IScatterSeries.Marker
        Get
            Return _Marker
        End Get
        Set(value As MarkerType)
            Me.SetValue(Of MarkerType)(_Marker, value, Nothing, "Marker", False)
        End Set
    End Property
    ''' <summary>
    ''' By default scatter points draw as circles of size 6, unlike LineSeriesBase, whose marker
    ''' fields start at their type defaults.
    ''' </summary>
    Private _Marker As MarkerType = MarkerType.Circle

    Public Property MarkerSize As Double Implements IScatterSeries.MarkerSize
        Get
            Return _MarkerSize
        End Get
        Set(value As Double)
            Me.SetValue(Of Double)(_MarkerSize, value, Nothing, "MarkerSize", False)
        End Set
    End Property
    Private _MarkerSize As Double = 6
#End Region


    Public Property RelativeModeAxis As SeriesRelativeModeAxis
        Get
            Return _RelativeModeAxis
        End Get
        Set(value As SeriesRelativeModeAxis)
            Me.SetValue(Of SeriesRelativeModeAxis)(_RelativeModeAxis, value, Nothing, "RelativeModeAxis", False)
        End Set
    End Property
    ''' <summary>
    ''' Both relative-mode settings start at None; changing either one triggers a rebuild through
    ''' the merged stream in the constructor.
    ''' </summary>
    Private _RelativeModeAxis As SeriesRelativeModeAxis = SeriesRelativeModeAxis.None

    Public Property RelativeModeType As SeriesRelativeModeType
        Get
            Return _RelativeModeType
        End Get
        Set(value As SeriesRelativeModeType)
            Me.SetValue(Of SeriesRelativeModeType)(_RelativeModeType, value, Nothing, "RelativeModeType", False)
        End Set
    End Property
    Private _RelativeModeType As SeriesRelativeModeType = SeriesRelativeModeType.None

    ''' <summary>
    ''' Passes both the user-set axis and the user-set type, whereas the bar and line series always
    ''' fix the type to FirstPoint.
    ''' </summary>
    Private Sub UpdateRelativeSeries()
        SeriesRelativeModeUtility.UpdateCollectionFromSource(Points, _ActualPointsInternal, RelativeModeAxis, RelativeModeType)
    End Sub

    ''' <summary>
    ''' Nothing means no selection, which is exactly what the SelectedPoint.HasValue check in the
    ''' constructor filter tests.
    ''' </summary>
    Private Sub ClearSelectedPoint()
        SelectedPoint = Nothing
    End Sub

End Class
End Namespace
