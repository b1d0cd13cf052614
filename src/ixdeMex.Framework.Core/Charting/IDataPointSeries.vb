Imports System

Namespace Charting

    ''' <summary>
    ''' represents series that have points specified by X and Y
    ''' </summary>
    Public Interface IDataPointSeries
        Inherits IXYAxisRangeSeries

        ''' <summary>
        ''' gets a collection of data points loaded from source data
        ''' </summary>
        ReadOnly Property Points As IReadOnlyCollection(Of DataPoint)

        ''' <summary>
        ''' specifies the current point (usually set by mouse hovering)
        ''' </summary>
        ''' <returns></returns>
        Property CurrentPoint As DataPoint?

        ''' <summary>
        ''' specifies the selected point (set by selection tool)
        ''' </summary>
        ''' <returns></returns>
        Property SelectedPoint As DataPoint?

        ''' <summary>
        ''' a function used to format X value data
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property XFormatter As Func(Of Double, String)

        ''' <summary>
        ''' a function used to format Y value data
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property YFormatter As Func(Of Double, String)

    End Interface

End Namespace
