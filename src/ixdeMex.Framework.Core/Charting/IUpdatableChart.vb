Imports System.Collections.Generic
Imports ixdeMex.Framework.Core.Collections

Namespace Charting

    ''' <summary>
    ''' represents a chart with updatable lists
    ''' </summary>
    Public Interface IUpdatableChart
        Inherits IChart
        ''' <summary>
        ''' the editable list of axes
        ''' </summary>
        ReadOnly Property Axes As IRangeList(Of IAxis)
        ''' <summary>
        ''' the editable list of series
        ''' </summary>
        ReadOnly Property Series As IRangeList(Of ISeries)
        ''' <summary>
        ''' the editable list of annotations
        ''' </summary>
        ReadOnly Property Annotations As IRangeList(Of IAnnotation)
    End Interface

End Namespace
