Namespace Charting

    ''' <summary>
    ''' represents an XY annotation object
    ''' </summary>
    Public Interface IXYAxisAnnotation
        Inherits IAnnotation
        ''' <summary>
        ''' the XAxis used
        ''' </summary>
        ''' <returns></returns>
        Property XAxis As IAxis
        ''' <summary>
        ''' the YAxis used
        ''' </summary>
        ''' <returns></returns>
        Property YAxis As IAxis
    End Interface


End Namespace
