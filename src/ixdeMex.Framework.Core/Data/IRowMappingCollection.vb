Imports System.Collections.Generic

Namespace Data

    ''' <summary>
    ''' represents a set of column mapping operations for an entity.
    ''' </summary>
    Public Interface IRowMappingCollection(Of T)
        Inherits IList(Of IRowMapping(Of T))

        ''' <summary>
        ''' returns a string type converter implementation
        ''' </summary>
        ''' <typeparam name="TProperty">a type responsible for converting input to output</typeparam>
        ''' <returns>a string type converter</returns>
        Function GetConverter(Of TProperty)() As IStringTypeConverter(Of TProperty)

    End Interface

End Namespace
