Imports System.Globalization

Namespace Data
''' <summary>
''' Holds fixed date and time pattern strings and a lookup that turns a DateTimeFormat choice into a
''' format string for Date.ToString. The private constructor means members are reached only through
''' the class name.
''' </summary>
Public NotInheritable Class FormatStrings
    ''' <summary>
    ''' Fixed patterns, independent of the culture's own date patterns.
    ''' </summary>
    Public Shared ReadOnly Epoch As String = "yyyy-MM-dd HH:mm:ss"
    ''' <summary>
    ''' EpochDate and EpochTime are the date and time halves of Epoch, and EpochNoSeconds is Epoch
    ''' without its ":ss" part.
    ''' </summary>
    Public Shared ReadOnly EpochDate As String = "yyyy-MM-dd"
    Public Shared ReadOnly EpochTime As String = "HH:mm:ss"
    Public Shared ReadOnly EpochNoSeconds As String = "yyyy-MM-dd HH:mm"

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Maps a DateTimeFormat choice to a pattern. culture is read only for the culture-based cases.
    ''' </summary>
    Public Shared Function GetDateTimeFormatString(culture As CultureInfo, dtFormat As DateTimeFormat, Optional customFormat As String = Nothing) As String
        ' Each supported case sets this once before the single Return, and any other value throws
        ' first.
        Dim formatString As String
        Select Case dtFormat
            Case DateTimeFormat.ShortDate
                ' The culture-based cases read culture.DateTimeFormat, so a Nothing culture throws
                ' a NullReferenceException here. The Custom and Epoch cases never touch culture.
                formatString = culture.DateTimeFormat.ShortDatePattern
            Case DateTimeFormat.LongDate
                formatString = culture.DateTimeFormat.LongDatePattern
            Case DateTimeFormat.ShortTime
                formatString = culture.DateTimeFormat.ShortTimePattern
            Case DateTimeFormat.LongTime
                formatString = culture.DateTimeFormat.LongTimePattern
            Case DateTimeFormat.FullDateTime
                formatString = culture.DateTimeFormat.FullDateTimePattern
            Case DateTimeFormat.MonthDay
                formatString = culture.DateTimeFormat.MonthDayPattern
            ' RFC1123 and both sortable patterns are fixed by .NET, so they come out the same for
            ' every culture even though they are read through culture.
            Case DateTimeFormat.RFC1123
                formatString = culture.DateTimeFormat.RFC1123Pattern
            Case DateTimeFormat.SortableDateTime
                formatString = culture.DateTimeFormat.SortableDateTimePattern
            Case DateTimeFormat.UniversalSortableDateTime
                formatString = culture.DateTimeFormat.UniversalSortableDateTimePattern
            Case DateTimeFormat.YearMonth
                formatString = culture.DateTimeFormat.YearMonthPattern
            Case DateTimeFormat.Custom
                ' Returned as given, including Nothing.
                formatString = customFormat
            ' The Epoch cases ignore culture and return the shared fields, with a zero-padded
            ' 24-hour clock, so 9 p.m. shows as 21:00:00.
            Case DateTimeFormat.Epoch
                formatString = FormatStrings.Epoch
            Case DateTimeFormat.EpochDate
                formatString = FormatStrings.EpochDate
            Case DateTimeFormat.EpochTime
                formatString = FormatStrings.EpochTime
            Case DateTimeFormat.EpochNoSeconds
                formatString = FormatStrings.EpochNoSeconds
            Case Else
                ' Any enum value without a case here throws.
                Throw New ArgumentException("Not a supported format")
        End Select
        Return formatString
    End Function
End Class
End Namespace
