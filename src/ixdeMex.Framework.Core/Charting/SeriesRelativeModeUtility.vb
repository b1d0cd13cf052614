' Converts data points into values relative to a reference point, which is either the first point
' or the average of all points, on the X axis, the Y axis or both. UpdateCollectionFromSource
' fills a target collection, and GetPointsForMode picks the strategy. Both strategies subtract
' through GetPointFromRelativePoint. The strategy functions are lazy iterators, so nothing is
' computed until the result is enumerated.
Imports DynamicData.Binding

Namespace Charting
Public NotInheritable Class SeriesRelativeModeUtility
    Private Sub New()
    End Sub

    Public Shared Sub UpdateCollectionFromSource(sourcePoints As IObservableCollection(Of DataPoint), targetPoints As IObservableCollection(Of DataPoint),
                                                 axis As SeriesRelativeModeAxis, type As SeriesRelativeModeType)
        ' An empty source clears the target and skips all mode logic.
        If sourcePoints.Count = 0 Then
            targetPoints.Clear()
            Return
        End If

        If axis = SeriesRelativeModeAxis.None OrElse type = SeriesRelativeModeType.None Then
            ' With no relative mode the points are copied unchanged. Suspending notifications
            ' batches the reload instead of reporting it one point at a time.
            Using targetPoints.SuspendNotifications
                targetPoints.Load(sourcePoints)
            End Using
        Else
            GetPointsForMode(sourcePoints, axis, type).PopulateInto(targetPoints)
        End If
    End Sub

    Public Shared Function GetPointsForMode(source As IEnumerable(Of DataPoint), axis As SeriesRelativeModeAxis, type As SeriesRelativeModeType) As IEnumerable(Of DataPoint)
        If type = SeriesRelativeModeType.None OrElse axis = SeriesRelativeModeAxis.None Then
            'nothing to do
            Return source
        End If

        Select Case type
            Case SeriesRelativeModeType.FirstPoint
                Return GetPointsForFirstPoint(source, axis)
            Case SeriesRelativeModeType.Average
                Return GetPointsForAverage(source, axis)
            Case Else
                Throw New NotSupportedException()
        End Select
    End Function

    ''' <summary>
    ''' Subtracts the reference only on the chosen axes. For example, source (5, 8) against
    ''' reference (2, 3) gives (5, 5) in YAxis mode and (3, 5) in XYAxes mode.
    ''' </summary>
    Public Shared Function GetPointFromRelativePoint(sourcePoint As DataPoint, relativePoint As DataPoint, axis As SeriesRelativeModeAxis) As DataPoint
        Select Case axis
            Case SeriesRelativeModeAxis.None
                Return sourcePoint
            Case SeriesRelativeModeAxis.XAxis
                Return New DataPoint(sourcePoint.X - relativePoint.X, sourcePoint.Y, Nothing)
            Case SeriesRelativeModeAxis.YAxis
                Return New DataPoint(sourcePoint.X, sourcePoint.Y - relativePoint.Y, Nothing)
            Case SeriesRelativeModeAxis.XYAxes
                Return New DataPoint(sourcePoint.X - relativePoint.X, sourcePoint.Y - relativePoint.Y, Nothing)
            Case Else
                Throw New NotSupportedException()
        End Select
    End Function

    Public Shared Function GetAverage(source As IEnumerable(Of DataPoint)) As DataPoint
        Dim sumX As Double = 0, sumY As Double = 0
        Dim count As Integer = 0

        For Each pt In source
            sumX += pt.X
            sumY += pt.Y
            count += 1
        Next

        ' An empty source returns Nothing instead of dividing by zero.
        If count = 0 Then
            Return Nothing
        Else
            Return New DataPoint(sumX / count, sumY / count, Nothing)
        End If
    End Function

    Public Shared Iterator Function GetPointsForFirstPoint(source As IEnumerable(Of DataPoint), axis As SeriesRelativeModeAxis) As IEnumerable(Of DataPoint)
        Dim first As DataPoint = Nothing
        Dim firstIndex As Integer = 0

        For Each pt In source
            ' The first enumerated point becomes the reference for every point, so with XYAxes the
            ' inputs (1, 4) and (3, 7) yield (0, 0) and (2, 3).
            If firstIndex = 0 Then
                first = pt
            End If

            Yield GetPointFromRelativePoint(pt, first, axis)
            firstIndex += 1
        Next
    End Function

    Public Shared Iterator Function GetPointsForAverage(source As IEnumerable(Of DataPoint), axis As SeriesRelativeModeAxis) As IEnumerable(Of DataPoint)
        ' The source is enumerated twice, once for the average and once for the output, so it must
        ' yield the same points each time.
        Dim average = GetAverage(source)

        For Each pt In source
            Yield GetPointFromRelativePoint(pt, average, axis)
        Next
    End Function

End Class
End Namespace
