' Extension helpers for dates and ranges. They clamp a date to the first or last second of its
' day, format with the shared epoch patterns, convert between DateRange and DateTimeRange, and
' trim a range's end to the current time. The nullable overloads pass Nothing through.
Imports System.Runtime.CompilerServices

Namespace Data
Public Module DateExtensions
    <Extension()>
    Public Function SetTimeToStartOfDay(target As Date) As Date
        ' Building a new Date drops the milliseconds and leaves Kind as Unspecified.
        Return New Date(target.Year, target.Month, target.Day, 0, 0, 0)
    End Function

    <Extension()>
    Public Function SetTimeToEndOfDay(target As Date) As Date
        ' The end is exactly 23:59:59, so times within the final second, such as 23:59:59.5, fall
        ' after it.
        Return New Date(target.Year, target.Month, target.Day, 23, 59, 59)
    End Function

    <Extension()>
    Public Function SetTimeToStartOfDay(target As Date?) As Date?
        If target.HasValue Then
            Return target.Value.SetTimeToStartOfDay
        Else
            Return Nothing
        End If
    End Function

    <Extension()>
    Public Function SetTimeToEndOfDay(target As Date?) As Date?
        If target.HasValue Then
            Return target.Value.SetTimeToEndOfDay
        Else
            Return Nothing
        End If
    End Function

    <Extension()>
    Public Function ToEpochFormat(target As Date) As String
        Return target.ToString(FormatStrings.Epoch)
    End Function

    <Extension()>
    Public Function ToEpochNoSecondsFormat(target As Date) As String
        Return target.ToString(FormatStrings.EpochNoSeconds)
    End Function

    <Extension()>
    Public Function ToEpochDateFormat(target As Date) As String
        Return target.ToString(FormatStrings.EpochDate)
    End Function

    <Extension()>
    Public Function ToEpochTimeFormat(target As Date) As String
        Return target.ToString(FormatStrings.EpochTime)
    End Function

    <Extension()>
    Public Function ToDateRange(dateTimeRange As DateTimeRange) As DateRange
        ' An empty range maps straight to the other type's Empty.
        If dateTimeRange.IsEmpty Then
            Return DateRange.Empty
        Else
            Return New DateRange(dateTimeRange)
        End If
    End Function

    <Extension()>
    Public Function ToDateTimeRange(dateRange As DateRange) As DateTimeRange
        If dateRange.IsEmpty Then
            Return DateTimeRange.Empty
        Else
            Return New DateTimeRange(dateRange)
        End If
    End Function

    <Extension()>
    Public Function CapEndDateToNow(dateTimeRange As DateTimeRange) As DateTimeRange
        Dim [end] = Date.Now
        ' An end at or before now comes back unchanged.
        If dateTimeRange.IsEmpty OrElse (dateTimeRange.EndDateTime <= [end]) Then
            Return dateTimeRange
        Else
            ' The constructor orders its endpoints, so a range wholly in the future becomes now to
            ' its old start. For example, tomorrow 08:00–10:00 turns into now–tomorrow 08:00.
            Dim capDateRange = New DateTimeRange(dateTimeRange.StartDateTime, [end])
            Return capDateRange
        End If
    End Function
End Module
End Namespace
