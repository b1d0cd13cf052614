Imports System.Collections.Generic
Imports System.ComponentModel

Namespace Charting

    ''' <summary>
    ''' represents a chart
    ''' </summary>
    Public Interface IChart
        Inherits INotifyPropertyChanged
        ''' <summary>
        ''' the chart title
        ''' </summary>
        ''' <returns></returns>
        Property Heading As String
        ''' <summary>
        ''' gets the chart axes
        ''' </summary>
        ReadOnly Property Axes As IEnumerable(Of IAxis)
        ''' <summary>
        ''' gets the chart series
        ''' </summary>
        ReadOnly Property Series As IEnumerable(Of ISeries)
        ''' <summary>
        ''' gets the chart annotations
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Annotations As IEnumerable(Of IAnnotation)
    End Interface

End Namespace
