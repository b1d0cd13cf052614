Imports System

Namespace Charting

    ''' <summary>
    ''' determines whether a series can be displayed in relative mode and to which axis
    ''' </summary>
    Public Enum SeriesRelativeModeAxis

        ''' <summary>
        ''' series cannot be displayed in relative mode
        ''' </summary>
        None

        ''' <summary>
        ''' series allows relative mode on X axis
        ''' </summary>
        XAxis

        ''' <summary>
        ''' series allows relative mode on Y axis
        ''' </summary>
        YAxis

        ''' <summary>
        ''' series allows relative mode on both X and Y axes
        ''' </summary>
        XYAxes

    End Enum

End Namespace
