Imports System.Collections.Generic
Imports System.ComponentModel
Imports ixdeMex.Framework.Core.Collections

Namespace Charting

    ''' <summary>
    ''' represents a generic chart axis
    ''' </summary>
    Public Interface IAxis
        Inherits INotifyPropertyChanged
        ''' <summary>
        ''' the ID value for the axis, used to allow linking axes to a specific ID value
        ''' </summary>
        ''' <returns></returns>
        Property ID As String
        ''' <summary>
        ''' the axis title
        ''' </summary>
        ''' <returns></returns>
        Property Title As String
        ''' <summary>
        ''' a value indicating whether the title will be visible
        ''' </summary>
        ''' <returns></returns>
        Property DisplayTitle As Boolean
        ''' <summary>
        ''' the units of the axis
        ''' </summary>
        ''' <returns></returns>
        Property Units As String
        ''' <summary>
        ''' gets or sets the axis position, should be used to be consumer implementation
        ''' </summary>
        Property Position As Charting.AxisPosition
        ''' <summary>
        ''' a value indication whether the axis is visible
        ''' </summary>
        ''' <returns></returns>
        Property IsVisible As Boolean
        ''' <summary>
        ''' a value indicatiing whether the axis has values increasing from top downwards or from bottom upwards
        ''' </summary>
        ''' <returns></returns>
        Property IsInverted As Boolean
        ''' <summary>
        ''' gets or sets the current axis extents (used to pass an already determined extents from the chart initializaiton)
        ''' </summary>
        ''' <returns></returns>
        Property CurrentExtents As DataRange
        ''' <summary>
        ''' gets a list of backgrounds
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Backgrounds As IRangeList(Of IAxisBackground)
        ''' <summary>
        ''' gets or sets the combined range of the data shown against the axis
        ''' </summary>
        Property DataRange As DataRange
        ''' <summary>
        ''' gets the bounds of the axis when zoomed to its extents
        ''' </summary>
        ReadOnly Property ActualBounds As AxisBounds
        ''' <summary>
        ''' gets the intervals (bounds and step) of the current extents
        ''' </summary>
        ReadOnly Property CalculatedIntervals As AxisBounds
        ''' <summary>
        ''' gets a function that formats the axis values
        ''' </summary>
        ReadOnly Property ValueFormatter As Func(Of Double, String)
    End Interface


End Namespace
