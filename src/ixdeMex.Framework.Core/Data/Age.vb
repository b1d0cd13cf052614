' Holds an age measured at a known moment and reports how old that is now. Format backs the age
' off the update time to find the origin. It then formats the time from that origin to the current
' clock.
Namespace Data
Public Class Age
    Private _Age As TimeSpan
    Private _Updated As Date

    ''' <summary>
    ''' The nullable overloads map Nothing to Nothing and pass real values to the plain overloads.
    ''' </summary>
    Public Shared Function FromTicks(ticks As Long?) As Age
        If ticks IsNot Nothing Then
            Return FromTicks(ticks.Value)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function FromTicks(ticks As Long) As Age
        Return New Age(TimeSpan.FromTicks(ticks))
    End Function

    Public Shared Function FromSeconds(seconds As Double?) As Age
        If seconds IsNot Nothing Then
            Return FromSeconds(seconds.Value)
        Else
            Return Nothing
        End If
    End Function

    Public Shared Function FromSeconds(seconds As Double) As Age
        Return New Age(TimeSpan.FromSeconds(seconds))
    End Function

    Public Sub New(timeSpan As TimeSpan)
        Me.New(timeSpan, Date.Now)
    End Sub

    Public Sub New(timeSpan As TimeSpan, updated As Date)
        _Age = timeSpan
        _Updated = updated
    End Sub

    Public ReadOnly Property TimeSpan As TimeSpan
        Get
            Return _Age
        End Get
    End Property

    Public ReadOnly Property Updated As Date
        Get
            Return _Updated
        End Get
    End Property

    Public Function GetCurrentValue() As String
        Return Format(Updated, TimeSpan)
    End Function

    Public Shared Function Format(updated As Date, age As TimeSpan) As String
        Try
            ' Example: an age of 10s updated at 12:00:00 and read at 12:00:05 gives origin
            ' 11:59:50 and the text 00:00:15. Out-of-range dates throw here and produce Nothing.
            Dim tsDate = updated.Add(-age)
            Return TimeSpanToString(Date.Now - tsDate)
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    Private Shared Function TimeSpanToString(ageTs As TimeSpan) As String
        ' More than 3650 days gives Nothing. Any other nonzero day count, negative included, adds
        ' a day prefix such as 2d 03:04:05.
        If ageTs.Days > 3650 Then
            Return Nothing
        ElseIf Math.Abs(ageTs.Days) > 0 Then
            Return ageTs.ToString("d\d\ hh\:mm\:ss")
        Else
            Return ageTs.ToString("hh\:mm\:ss")
        End If
    End Function

    Public Overrides Function ToString() As String
        Return [GetCurrentValue]()
    End Function
End Class
End Namespace
