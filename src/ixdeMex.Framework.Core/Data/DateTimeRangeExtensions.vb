' Formats a range as its two ends joined by a separator with a space on each side. It also merges
' many ranges into one covering range.
Imports System.Runtime.CompilerServices
Namespace Data
Public Module DateTimeRangeExtensions
    <Extension()>
    Public Function ToEpochFormat(dateRange As DateTimeRange, Optional separator As String = "-") As String
        ' With the default separator the result reads start - end, each end in the epoch pattern.
        Return String.Format("{0} {1} {2}", dateRange.StartDateTime.ToEpochFormat, separator, dateRange.EndDateTime.ToEpochFormat)
    End Function

    <Extension()>
    Public Function ToEpochNoSecondsFormat(dateRange As DateTimeRange, Optional separator As String = "-") As String
        Return String.Format("{0} {1} {2}", dateRange.StartDateTime.ToEpochNoSecondsFormat, separator, dateRange.EndDateTime.ToEpochNoSecondsFormat)
    End Function

    <Extension()> _
    Public Function ToMinMaxRange(ranges As IEnumerable(Of DateTimeRange)) As DateTimeRange
        ' The merge starts from Empty, and empty ranges are skipped, so no input or only empty
        ' ranges return Empty.
        Dim minMax = DateTimeRange.Empty
        For Each range In ranges
            If range.IsEmpty Then
                'skip it
            Else
                ' A MinValue start counts as unset, and any later real start replaces it. Example:
                ' MinValue–09:00 then 08:00–10:00 give 08:00–10:00.
                If minMax.StartDateTime = Date.MinValue OrElse
                    (range.StartDateTime <> Date.MinValue AndAlso range.StartDateTime < minMax.StartDateTime) Then
                    minMax.StartDateTime = range.StartDateTime
                End If
                ' Date.MaxValue ends are taken only while no real end is held. Otherwise the largest end
                ' wins. Example: 08:00–10:00 and 07:00–09:00 give 07:00–10:00.
                If minMax.EndDateTime = Date.MaxValue OrElse minMax.EndDateTime = Date.MinValue OrElse
                    (range.EndDateTime <> Date.MaxValue AndAlso range.EndDateTime > minMax.EndDateTime) Then
                    minMax.EndDateTime = range.EndDateTime
                End If
            End If
        Next
        Return minMax
    End Function
End Module
End Namespace
