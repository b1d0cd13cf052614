Namespace Data

    ''' <summary>
    ''' represents a type converter for a specific output type
    ''' </summary>
    Public Interface IStringTypeConverter(Of TOutput)
        Inherits IStringTypeConverter

        ''' <summary>
        ''' Typed conversion of one input string; the untyped contract is inherited.
        ''' </summary>
        Function Convert(input As String) As TOutput

    End Interface

End Namespace

Namespace Data

    ''' <summary>
    ''' A converter from text to some type; IStringTypeConverter(Of TOutput) names the type.
    ''' </summary>
    Public Interface IStringTypeConverter
    End Interface

End Namespace
