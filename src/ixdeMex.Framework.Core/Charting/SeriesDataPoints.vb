' Pairs a data point series with the points read from it, exposing them as one read-only list
' whether one point or many were given. Both constructors reject a null series, and both
' properties stay fixed after construction.
Imports System.Collections.Generic
Imports System.Collections.ObjectModel


Namespace Charting


''' <summary>Represents data points retrieved from a series.</summary>
Public Class SeriesDataPoints

    Public Sub New(series As IDataPointSeries, dataPoint As DataPoint)
        If (series Is Nothing) Then
            Throw New System.ArgumentNullException(NameOf(series))
        End If

        Me._Series = series
        ' A single point goes into a one-element array, which already satisfies IReadOnlyList.
        Me._DataPoints = New DataPoint() {dataPoint}
    End Sub

    Public Sub New(series As IDataPointSeries, dataPoints As IList(Of DataPoint))
        If (series Is Nothing) Then
            Throw New System.ArgumentNullException(NameOf(series))
        End If

        Me._Series = series
        ' The wrapper reads through to the caller's list rather than copying it, so later changes
        ' to that list show here.
        Me._DataPoints = New ReadOnlyCollection(Of DataPoint)(dataPoints)
    End Sub


    ''' <summary>The series which was used to retrieve the data.</summary>
    Public ReadOnly Property Series As IDataPointSeries
        Get
            Return _Series
        End Get
    End Property
    Private _Series As IDataPointSeries


    ''' <summary>The data points requested from the series.</summary>
    Public ReadOnly Property DataPoints As IReadOnlyList(Of DataPoint)
        Get
            Return _DataPoints
        End Get
    End Property
    Private _DataPoints As IReadOnlyList(Of DataPoint)

End Class

End Namespace
