Namespace Charting

    ''' <summary>
    ''' represents a textual annotation object
    ''' </summary>
    Public Interface ITextAnnotation
        Inherits IXYAxisAnnotation
        ''' <summary>
        ''' annotation text
        ''' </summary>
        ''' <returns></returns>
        Property Text As String
    End Interface

End Namespace
