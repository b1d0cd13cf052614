Imports System.Collections.Generic

Namespace MVVM

    ''' <summary>
    ''' represents a provider able to provider a set of types
    ''' </summary>
    Public Interface ITypeProvider

        ''' <summary>
        ''' gets an enumerator of types
        ''' </summary>
        ''' <returns>types</returns>
        Function GetTypes() As IEnumerable(Of Type)

    End Interface

End Namespace
