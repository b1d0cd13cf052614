Imports System.Linq.Expressions
Imports ixdeMex.Framework.Core.Data

Namespace Data
Public Module ColumnManyRangeMappingExtensions

    ''' <summary>
    ''' Maps a property to a specific columns using a range of indexes using a custom cell converter. 
    ''' </summary>
    ''' <typeparam name="T">Entity root object type</typeparam>
    ''' <typeparam name="TProperty">Type of property to be mapped from the string data</typeparam>
    <Runtime.CompilerServices.Extension()>
    Public Sub PropertyFromManyUsingRange(Of T, TProperty)(collection As IRowMappingCollection(Of T), propertyExpression As System.Linq.Expressions.Expression(Of System.Func(Of T, List(Of TProperty))),
                                                  startIndex As Integer, endIndex As Integer,
                                                  Optional converter As IStringTypeConverter(Of TProperty) = Nothing)

        ' This is a overload method that uses the IStringTypeConverter(Of TProperty) parameter to convert the row value to the model's property value.

        Dim converter_ = If(converter, collection.GetConverter(Of TProperty)())
        ' A converter passed in takes precedence over the collection's converter for TProperty.
        ' Both indexes are handed to the mapping without any check in this method.
        Dim mapping = New ColumnManyRangeMapping(Of T, TProperty)(propertyExpression, converter_, startIndex, endIndex)
        collection.Add(mapping)
    End Sub

    ''' <summary>
    ''' Maps a property to a specific columns using a range of indexes using a custom cell converter. 
    ''' </summary>
    ''' <typeparam name="T">Entity root object type</typeparam>
    ''' <typeparam name="TProperty">Type of property to be mapped from the string data</typeparam>
    <Runtime.CompilerServices.Extension()>
    Public Sub PropertyFromManyUsingRange(Of T, TProperty)(collection As IRowMappingCollection(Of T), propertyExpression As System.Linq.Expressions.Expression(Of System.Func(Of T, List(Of TProperty))),
                                                  startIndex As Integer, endIndex As Integer,
                                                  converter As System.Func(Of String, TProperty))

        ' This is a overload method that uses a Lambda expression to convert the row value to the model's property value.
        Dim properConverter = New DelegateTypeConverter(Of TProperty)(converter)
        ' The lambda is wrapped so both overloads give the mapping the same converter interface. A
        ' null lambda throws ArgumentNullException from DelegateTypeConverter before anything is
        ' added.
        Dim mapping = New ColumnManyRangeMapping(Of T, TProperty)(propertyExpression, properConverter, startIndex, endIndex)
        collection.Add(mapping)
    End Sub

End Module
End Namespace
