' Keeps an ObservableCollection of field objects for a source type T, with members to create
' fields from property expressions and to load from or update a source.
Imports System.Collections.ObjectModel
Imports System.Linq.Expressions

Namespace MVVM
Public Class FieldManager(Of T)

    Public ReadOnly Property Fields As New ObservableCollection(Of Object)

    Public Function CreateField(Of TProperty)(ByVal propertyExpression As Expression(Of Func(Of T, TProperty))) As Field(Of TProperty)
    End Function

    Public Sub Load(source As T)

    End Sub

    Public Sub Update(source As T)

    End Sub
End Class
End Namespace
