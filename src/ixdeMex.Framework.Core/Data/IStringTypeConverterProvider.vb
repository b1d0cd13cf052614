Imports System
Imports Microsoft.VisualBasic

Namespace Data

    ''' <summary>
    ''' represents a provided that can create
    ''' a string type converter for a given output type
    ''' </summary>
    Public Interface IStringTypeConverterProvider

        ''' <summary>
        ''' returns a string type converter able to provide a converted output from a string input
        ''' </summary>
        Function GetConverter(Of TOutput)() As IStringTypeConverter(Of TOutput)

    End Interface

End Namespace
