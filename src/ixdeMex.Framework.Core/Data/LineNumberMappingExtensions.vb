Imports System.Linq.Expressions
Imports ixdeMex.Framework.Core.Data

Namespace Data
Public Module LineNumberMappingExtensions

    ''' <summary>
    ''' Maps the line number of a row to a specific property.
    ''' </summary>
    ''' <typeparam name="T">Entity root object type</typeparam>
    <Runtime.CompilerServices.Extension()>
    Public Sub PropertyFromLineNumber(Of T)(collection As IRowMappingCollection(Of T),
                                                  propertyExpression As System.Linq.Expressions.Expression(Of System.Func(Of T, Integer)))
        ' Identity conversion: the row's line number is stored unchanged in the Integer property.
        Dim mapping As IRowMapping(Of T) =
            New LineNumberMapping(Of T, Integer)(propertyExpression, Function(x) x)
        collection.Add(mapping)
    End Sub

    ''' <summary>
    ''' Maps the line number of a row to a specific property, with the line number
    ''' passed through a custom converter function.
    ''' </summary>
    ''' <typeparam name="T">Entity root object type</typeparam>
    ''' <typeparam name="TProperty">Type of property to be mapped from the line number</typeparam>
    <Runtime.CompilerServices.Extension()>
    Public Sub PropertyFromLineNumber(Of T, TProperty)(collection As IRowMappingCollection(Of T),
                                                  propertyExpression As System.Linq.Expressions.Expression(Of System.Func(Of T, TProperty)),
                                                  lineNumberConverter As System.Func(Of Integer, TProperty))
        ' The converter receives the row's line number. A null expression or converter throws
        ' ArgumentNullException from LineNumberMapping, so nothing is added.
        Dim mapping As IRowMapping(Of T) =
            New LineNumberMapping(Of T, TProperty)(propertyExpression, lineNumberConverter)
        collection.Add(mapping)
    End Sub

End Module
End Namespace
