Namespace Charting

    ''' <summary>
    ''' represents an annotation covering a range on each axis
    ''' </summary>
    Public Interface IRectangleAnnotation
        Inherits IXYAxisAnnotation

        Property XRange As DataRange
        Property YRange As DataRange

    End Interface

End Namespace
