' Two point series, a bar series and a line series, keep the editable source collection (Points)
' apart from the drawn collection (ActualPoints). BuildCollections rewrites the internal drawn
' collection from Points through SeriesRelativeModeUtility, using RelativeMode and the first point
' as the reference. UpdateXRange and UpdateYRange then copy that collection's ranges into the
' series, so the axis ranges follow the drawn values, not the raw ones. The handlers ignore their
' notification arguments and act only on the current state. LineSeries also clears SelectedPoint
' whenever the drawn collection changes.
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM
Imports DynamicData
Imports DynamicData.Binding
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Reactive.Linq

Namespace Charting
Partial Public Class LinearBarSeries : Inherits DataPointSeries
    Implements ILinearBarSeries, IUpdatableDataPoints, ISeriesRelativeMode

    ''' <summary>
    ''' Runs the parameterless constructor first; Points must already exist by then, because
    ''' PopulateCollection writes the given points into it.
    ''' </summary>
    Public Sub New(ByVal points As IEnumerable(Of DataPoint))
        Me.New()
        points.PopulateCollection(Me.Points)
    End Sub


    ''' <summary>
    ''' Updatable points are of the form y = f(x). 
    ''' </summary>
    Public ReadOnly Property Points() As DataPointCollection Implements IUpdatableDataPoints.Points
                Get
                    Return _Points
                End Get
            End Property

    Public ReadOnly Property ActualPoints() As ReadOnlyObservableCollectionEx(Of DataPoint) Implements IUpdatableDataPoints.ActualPoints
        Get
            Return _ActualPoints
        End Get
    End Property

    ''' <summary>
    ''' The base series reads its points through this override, so it sees the transformed
    ''' ActualPoints rather than the raw Points.
    ''' </summary>
    Protected Overrides ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint)
        Get
            Return Me.ActualPoints
        End Get
    End Property

    ''' <summary>
    ''' Private, yet it still satisfies the interface member, so it can be reached only through an
    ''' IUpdatableDataPoints reference; it returns the same object as Points.
    ''' </summary>
    Private ReadOnly Property SourcePoints As IObservableCollection(Of DataPoint) Implements IUpdatableDataPoints.SourcePoints
        Get
            Return Me.Points
        End Get
    End Property

#Region "IBarSeries"

    Public Property StrokeThickness() As Double Implements ILinearBarSeries.StrokeThickness
        Get
            Return _StrokeThickness
        End Get
        Set
            Me.SetValue(_StrokeThickness, Value)
        End Set
    End Property

    Public Property StrokeColor() As Media.ArgbColor Implements ILinearBarSeries.StrokeColor
        Get
            Return _StrokeColor
        End Get
        Set
            Me.SetValue(_StrokeColor, Value)
        End Set
    End Property

    Public Property RelativeMode As SeriesRelativeModeAxis Implements ISeriesRelativeMode.RelativeMode 
        Get
            Return _RelativeMode
        End Get
        Set
            Me.SetValue(_RelativeMode, Value)
        End Set
    End Property

    ''' <summary>
    ''' The Unit argument carries no data; any rebuild signal causes a full rebuild.
    ''' </summary>
    Private Sub OnRebuildRequested(ByVal __ As Unit)
        BuildCollections()
    End Sub

    Private Sub BuildCollections()
            ' FirstPoint is fixed, so the relative reference is always the series' first point;
            ' only the relative axis varies, through RelativeMode.
            SeriesRelativeModeUtility.UpdateCollectionFromSource(Me.Points, _ActualPointsInternal, Me.RelativeMode, SeriesRelativeModeType.FirstPoint)
    End Sub

    Private Sub UpdateXRange(ByVal __ As PropertyValue(Of DataPointCollection, DataRange))
        ' Takes the range of the drawn collection, not of Points, so a relative transform shows in
        ' the axis range.
        Me.XRange = _ActualPointsInternal.XRange
    End Sub

    Private Sub UpdateYRange(ByVal __ As PropertyValue(Of DataPointCollection, DataRange))
        Me.YRange = _ActualPointsInternal.YRange
    End Sub

#End Region

End Class


''' <summary>
''' Repeats the bar series' source-to-drawn pipeline on top of LineSeriesBase and adds clearing of
''' the selection.
''' </summary>
Public Class LineSeries : Inherits LineSeriesBase
    Implements IUpdatableDataPoints, ISeriesRelativeMode

    ''' <summary>
    ''' Updatable points are of the form y = f(x). 
    ''' </summary>
    Public ReadOnly Property Points() As DataPointCollection Implements IUpdatableDataPoints.Points
                Get
                    Return _Points
                End Get
            End Property
    Private _Points As DataPointCollection

    Public ReadOnly Property ActualPoints() As ReadOnlyObservableCollectionEx(Of DataPoint) Implements IUpdatableDataPoints.ActualPoints
        Get
            Return _ActualPoints
        End Get
    End Property
    Private _ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)
    Private _ActualPointsInternal As DataPointCollection

    Protected Overrides ReadOnly Property IDataPointSeries_Points As IReadOnlyCollection(Of DataPoint)
        Get
            Return Me.ActualPoints
        End Get
    End Property

    Private ReadOnly Property SourcePoints As IObservableCollection(Of DataPoint) Implements IUpdatableDataPoints.SourcePoints
        Get
            Return Me.Points
        End Get
    End Property

    Public Property RelativeMode As SeriesRelativeModeAxis Implements ISeriesRelativeMode.RelativeMode 
        Get
            Return _RelativeMode
        End Get
        Set
            Me.SetValue(_RelativeMode, Value)
        End Set
    End Property
    Private _RelativeMode As SeriesRelativeModeAxis

    Private Sub OnRebuildRequested(ByVal __ As Unit)
        BuildCollections()
    End Sub

    Private Sub BuildCollections()
            SeriesRelativeModeUtility.UpdateCollectionFromSource(Me.Points, _ActualPointsInternal, Me.RelativeMode, SeriesRelativeModeType.FirstPoint)
    End Sub

    Private Sub UpdateXRange(ByVal __ As PropertyValue(Of DataPointCollection, DataRange))
        Me.XRange = _ActualPointsInternal.XRange
    End Sub

    Private Sub UpdateYRange(ByVal __ As PropertyValue(Of DataPointCollection, DataRange))
        Me.YRange = _ActualPointsInternal.YRange
    End Sub

    ''' <summary>
    ''' Returns True only when a point is selected and ActualPoints no longer contains it; with no
    ''' selection it returns False. Contains compares DataPoint values, so an equal point rebuilt by
    ''' BuildCollections still counts as present.
    ''' </summary>
    Private Function IsSelectedPointRemoved(ByVal __ As EventNotification(Of ReadOnlyObservableCollectionEx(Of DataPoint), NotifyCollectionChangedEventArgs)) As Boolean
        If Me.SelectedPoint.HasValue Then
            Return Not Me.ActualPoints.Contains(Me.SelectedPoint.Value)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Clears the selection on every change to ActualPoints, whether or not the selected point was
    ''' removed.
    ''' </summary>
    Private Sub OnActualPointsChanged(ByVal __ As EventNotification(Of ReadOnlyObservableCollectionEx(Of DataPoint), NotifyCollectionChangedEventArgs))
        ClearSelectedPoint()
    End Sub

    Private Sub ClearSelectedPoint()
        Me.SelectedPoint = Nothing
    End Sub

End Class

End Namespace
