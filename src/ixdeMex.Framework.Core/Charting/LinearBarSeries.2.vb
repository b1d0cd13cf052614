' Keeps a displayed copy of a bar series' points in step with its editable Points collection and
' adds stroke styling. Unless RelativeMode is None, each point is shifted so the first point
' becomes the origin on X, Y or both axes. RaiseCollectionChangedFromSource turns each change of
' Points into either a full rebuild or an in-place insert or removal on the internal displayed
' collection. GetRelativePoint computes each shifted point. ActualPoints is what the series
' reports as its points, and the X and Y ranges are copied from the displayed collection.
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.Media
Imports ixdeMex.Framework.Core.MVVM
Imports System.Collections.Generic
Imports System.Collections.Specialized

Namespace Charting
Partial Public Class LinearBarSeries
    Inherits DataPointSeries
    Implements ILinearBarSeries, IUpdatableDataPoints, ISeriesRelativeMode

    ''' <summary>
    ''' Delegates to the parameterless constructor before copying the given points into Points.
    ''' </summary>
    Public Sub New(points As IEnumerable(Of DataPoint))
        Me.New()
        points.PopulateCollection(Me.Points)
    End Sub

#Region " Data "
    Public ReadOnly Property Points As DataPointCollection
    Public ReadOnly Property ActualPoints As ReadOnlyObservableCollectionEx(Of DataPoint)

    ''' <summary>
    ''' Exposes the editable collection, not the shifted display, as the source that updates come
    ''' from.
    ''' </summary>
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

#Region " Series styling "
    Public Property StrokeThickness As Double Implements ILinearBarSeries.StrokeThickness
        Get
            Return _StrokeThickness
        End Get
        Set(value As Double)
            Me.SetValue(_StrokeThickness, value, Nothing, "StrokeThickness", False)
        End Set
    End Property

    Public Property StrokeColor As ArgbColor Implements ILinearBarSeries.StrokeColor
        Get
            Return _StrokeColor
        End Get
        Set(value As ArgbColor)
            Me.SetValue(_StrokeColor, value, Nothing, "StrokeColor", False)
        End Set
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
        ' Clearing on an empty source keeps Points.First below from running on an empty
        ' collection.
        If Points.Count = 0 Then
            _ActualPointsInternal.Clear()
            Return
        End If

        ' With no shift the display mirrors the source, so the whole collection is reloaded on
        ' every change, with notifications suspended while loading.
        If Me.RelativeMode = SeriesRelativeMode.None Then
            Using _ActualPointsInternal.SuspendNotifications
                _ActualPointsInternal.Load(Points)
            End Using
        Else
            Dim firstValue = Points.First
            Select Case e.Action
                Case NotifyCollectionChangedAction.Add
                    ' A new first point changes the offset for all points. In XAxis mode, source
                    ' (10,5),(12,8) shows (0,5),(2,8); adding (7,1) at index 0 changes the display
                    ' to (0,1),(3,5),(5,8).
                    If e.NewStartingIndex = 0 Then
                        ' A new first point changes the offset, so every point is recomputed.
                        Call (From point In Points Select GetRelativePoint(firstValue, point, RelativeMode)).PopulateCollection(_ActualPointsInternal)
                    Else
                        ' Later additions share the unchanged offset, so only the new items are
                        ' shifted and inserted at the index they took in Points.
                        Dim newItems = e.NewItems.Cast(Of DataPoint)().Select(Function(x) GetRelativePoint(firstValue, x, RelativeMode))
                        Using _ActualPointsInternal.SuspendNotifications
                            _ActualPointsInternal.InsertRange(newItems, e.NewStartingIndex)
                        End Using
                    End If
                Case NotifyCollectionChangedAction.Move
                    Throw New NotImplementedException("ToDo")
                Case NotifyCollectionChangedAction.Remove
                    ' The first point here is already the new one, so every point is re-shifted
                    ' against it.
                    If e.OldStartingIndex = 0 Then
                        ' Removing the first point changes the offset, so every point is recomputed.
                        Call (From point In Points Select GetRelativePoint(firstValue, point, RelativeMode)).PopulateCollection(_ActualPointsInternal)
                    Else
                        Using _ActualPointsInternal.SuspendNotifications
                            ' Deletes from the highest index down so earlier removals don't move
                            ' the remaining targets; 3 items removed at index 2 delete indices 4,
                            ' 3, then 2.
                            For i = (e.OldStartingIndex + e.OldItems.Count - 1) To e.OldStartingIndex Step -1
                                _ActualPointsInternal.RemoveAt(i)
                            Next
                        End Using
                    End If
                Case NotifyCollectionChangedAction.Replace
                    Throw New NotImplementedException("ToDo")
                Case NotifyCollectionChangedAction.Reset
                    ' A reset carries no item detail, so everything is rebuilt from the source.
                    Call (From point In Points Select GetRelativePoint(firstValue, point, RelativeMode)).PopulateCollection(_ActualPointsInternal)
                Case Else
                    'Do nothing
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Subtracts the first point's X, Y or both, keeping the other coordinate; XYAxes with first
    ''' (10,5) maps (12,8) to (2,3). None throws NotSupportedException; the caller handles None
    ''' before reaching here.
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
        ' The argument is unused; the range comes from the displayed collection so shifted values
        ' are what the axes see.
        XRange = _ActualPointsInternal.XRange
    End Sub
    Private Sub UpdateYRange(args As DynamicData.Binding.PropertyValue(Of DataPointCollection, DataRange))
        YRange = _ActualPointsInternal.YRange
    End Sub

#End Region

End Class
End Namespace
