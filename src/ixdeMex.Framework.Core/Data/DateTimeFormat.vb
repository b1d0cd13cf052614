Imports System
Imports Microsoft.VisualBasic

Namespace Data

    ''' <summary>
    ''' represents a set of predefined date time formats
    ''' </summary>
    Public Enum DateTimeFormat
        ''' <summary>
        ''' uses custom defined format for the type
        ''' </summary>
        Custom

        ''' <summary>
        ''' uses defined format for epoch value
        ''' </summary>
        Epoch

        ''' <summary>
        ''' uses defined format for epoch value displayed as a date
        ''' </summary>
        EpochDate

        ''' <summary>
        ''' uses defined format for epoch value displayed as a time
        ''' </summary>
        EpochTime

        ''' <summary>
        ''' uses defined format for epoch value displayed without seconds
        ''' </summary>
        EpochNoSeconds

        ''' <summary>
        ''' uses a full date time format
        ''' </summary>
        FullDateTime

        ''' <summary>
        ''' uses a long date format
        ''' </summary>
        LongDate

        ''' <summary>
        ''' uses long time format
        ''' </summary>
        LongTime

        ''' <summary>
        ''' uses mont day format
        ''' </summary>
        MonthDay

        ''' <summary>
        ''' uses RFC1123 formatting 
        ''' </summary>
        RFC1123

        ''' <summary>
        ''' uses short date formatting
        ''' </summary>
        ShortDate

        ''' <summary>
        ''' uses short time formatting 
        ''' </summary>
        ShortTime

        ''' <summary>
        ''' uses sortable date time formatting
        ''' </summary>
        SortableDateTime

        ''' <summary>
        ''' uses universal sortable date time formatting
        ''' </summary>
        UniversalSortableDateTime

        ''' <summary>
        ''' uses year month formatting
        ''' </summary>
        YearMonth
    End Enum

End Namespace
