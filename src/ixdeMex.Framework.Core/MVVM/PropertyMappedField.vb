Imports System.Linq.Expressions

Namespace MVVM
''' <summary>
''' Pairs a Field(Of TProperty) with one property of TSource, picked by a typed lambda such as
''' Function(s) s.Name rather than by a string.
''' </summary>
Public Class PropertyMappedField(Of TSource, TProperty)
    Inherits Field(Of TProperty)

    Public Sub New(propertyExpression As Expression(Of Func(Of TSource, TProperty)))
        ' The expression is required, and Nothing throws at construction.
        If propertyExpression Is Nothing Then Throw New ArgumentNullException("propertyExpression")
    End Sub

    Public Sub Load(source As TSource)

    End Sub

    Public Sub Update(source As TSource)

    End Sub
End Class
End Namespace
