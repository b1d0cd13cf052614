Namespace Charting

    ''' <summary>
    ''' represents a line annotation
    ''' </summary>
    Public Interface ILineAnnotation
        Inherits IXYAxisAnnotation
    End Interface

End Namespace
