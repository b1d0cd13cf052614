Imports System
Imports Microsoft.VisualBasic

Namespace Data

    ''' <summary>
    ''' represents time interval
    ''' </summary>
    Public Enum DateInterval
        ''' <summary>
        ''' one day interval
        ''' </summary>
        Day

        ''' <summary>
        ''' one day of year interval
        ''' </summary>
        DayOfYear

        ''' <summary>
        ''' one hour interval
        ''' </summary>
        Hour

        ''' <summary>
        ''' one minute interval
        ''' </summary>
        Minute

        ''' <summary>
        ''' one month interval
        ''' </summary>
        Month

        ''' <summary>
        ''' one quarter of a year interval
        ''' </summary>
        Quarter

        ''' <summary>
        ''' one second interval
        ''' </summary>
        Second

        ''' <summary>
        ''' one weekday interval
        ''' </summary>
        Weekday

        ''' <summary>
        ''' one week of year interval
        ''' </summary>
        WeekOfYear

        ''' <summary>
        ''' one year interval
        ''' </summary>
        Year
    End Enum

End Namespace
