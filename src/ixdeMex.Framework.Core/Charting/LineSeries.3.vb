' Keeps a displayed copy of a line series' points in step with the editable Points collection.
' Unless RelativeMode is None, it shifts each point so the first point becomes the origin on X, Y
' or both axes. RaiseCollectionChangedFromSource applies one change of Points to the internal
' displayed collection, either by a full rebuild or by applying only the added or removed items.
' GetRelativePoint does the shift. ActualPoints is what the series reports, and the range handlers
' read from the displayed collection.
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM
Imports System.Collections.Generic
Imports System.Collections.Specialized

Namespace Charting
Partial Public Class LineSeries
    Inherits LineSeriesBase
    Implements IUpdatableDataPoints, ISeriesRelativeMode

    Public Sub New(points As IEnumerable(Of DataPoint))
        Me.New()
        points.PopulateCollection(Me.Points)
    End Sub

#Region " Data "
    Public ReadOnly Property Points As DataPointCollection
    Public ReadOnly Property ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)

    Private ReadOnly Property SourcePoints As DynamicData.Binding.IObservableCollection(Of DataPoint) Implements IUpdatableDataPoints.SourcePoints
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

#Region " RelativeMode "
    'Unless None, values are computed relative to the 1st value in series
    Public Property RelativeMode As SeriesRelativeMode Implements ISeriesRelativeMode.RelativeMode
        Get
            Return _RelativeMode
        End Get
        Set(value As SeriesRelativeMode)
            Me.SetValue(_RelativeMode, value, Nothing, "RelativeMode", False)
        End Set
    End Property

    Private Sub RaiseCollectionChangedFromSource(e As NotifyCollectionChangedEventArgs)
        ' An empty source clears the display whatever the mode or action, so Points.First below
        ' never runs on an empty collection.
        If Points.Count = 0 Then
            _ActualPointsInternal.Clear()
            Return
        End If

        ' With no shift the display is a plain copy, so the whole source is reloaded on every
        ' change, with notifications suspended during the load.
        If Me.RelativeMode = SeriesRelativeMode.None Then
            Using _ActualPointsInternal.SuspendNotifications
                _ActualPointsInternal.Load(Points)
            End Using
        Else
            Dim firstValue = Points.First
            ' Every shifted value depends on the first point, so adding or removing at index 0
            ' invalidates all of them. In XYAxes mode, source (10,5),(12,8) shows (0,0),(2,3);
            ' inserting (8,4) at index 0 changes the display to (0,0),(2,1),(4,4).
            If (e.Action = NotifyCollectionChangedAction.Add AndAlso e.NewStartingIndex = 0) OrElse
               (e.Action = NotifyCollectionChangedAction.Remove AndAlso e.OldStartingIndex = 0) Then
                ' The first point changed, so every displayed point is rebuilt from the new one.
                Call (From point In Points Select GetRelativePoint(firstValue, point, RelativeMode)).PopulateCollection(_ActualPointsInternal)
                Return
            End If
            Select Case e.Action
                Case NotifyCollectionChangedAction.Add
                    ' Items added after index 0 share the unchanged offset, so only they are
                    ' shifted and inserted at the index they took in Points.
                    Dim newItems = e.NewItems.Cast(Of DataPoint)().Select(Function(x) GetRelativePoint(firstValue, x, RelativeMode))
                    Using _ActualPointsInternal.SuspendNotifications
                        _ActualPointsInternal.InsertRange(newItems, e.NewStartingIndex)
                    End Using
                Case NotifyCollectionChangedAction.Move
                    Throw New NotImplementedException("ToDo")
                Case NotifyCollectionChangedAction.Remove
                    Using _ActualPointsInternal.SuspendNotifications
                        ' Runs from the highest removed index down to the lowest so earlier
                        ' removals don't shift later indices; removing 2 items at index 3 deletes
                        ' index 4, then 3.
                        For i = (e.OldStartingIndex + e.OldItems.Count - 1) To e.OldStartingIndex Step -1
                            _ActualPointsInternal.RemoveAt(i)
                        Next
                    End Using
                Case NotifyCollectionChangedAction.Replace
                    Throw New NotImplementedException("ToDo")
                Case NotifyCollectionChangedAction.Reset
                    ' A reset carries no item detail, so the display is rebuilt from the whole
                    ' source.
                    Call (From point In Points Select GetRelativePoint(firstValue, point, RelativeMode)).PopulateCollection(_ActualPointsInternal)
                Case Else
                    'Do nothing
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Subtracts the first point's coordinate on the chosen axes and keeps the other; YAxis with
    ''' first (10,5) maps (12,8) to (12,3). None throws, which the caller avoids by handling None
    ''' first.
    ''' </summary>
    Private Function GetRelativePoint(firstValue As DataPoint, currentValue As DataPoint, mode As SeriesRelativeMode) As DataPoint
        Select Case mode
            Case SeriesRelativeMode.XAxis
                Return New DataPoint(currentValue.X - firstValue.X, currentValue.Y)
            Case SeriesRelativeMode.YAxis
                Return New DataPoint(currentValue.X, currentValue.Y - firstValue.Y)
            Case SeriesRelativeMode.XYAxes
                Return New DataPoint(currentValue.X - firstValue.X, currentValue.Y - firstValue.Y)
            Case Else
                Throw New NotSupportedException
        End Select
    End Function
#End Region

#Region " Ranges "

    Private Sub UpdateXRange(args As DynamicData.Binding.PropertyValue(Of DataPointCollection, DataRange))
        ' The argument is ignored; the range is re-read from the displayed collection.
        XRange = _ActualPointsInternal.XRange
    End Sub
    Private Sub UpdateYRange(args As DynamicData.Binding.PropertyValue(Of DataPointCollection, DataRange))
        YRange = _ActualPointsInternal.YRange
    End Sub

#End Region

End Class
End Namespace
