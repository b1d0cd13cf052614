Imports ixdeMex.Framework.Core.Utilities
Imports System.Linq.Expressions

Namespace Data
''' <summary>
''' Fills one property of an entity from a row's line number, passed through a conversion function
''' the caller supplies. The constructor checks both arguments and binds a setter delegate to the
''' extracted property's SetValue. For each row, MapRow runs the converter and then the setter.
''' Calls made through IRowMapping reach MapRow through the private interface method.
''' </summary>
Public Class LineNumberMapping(Of TEntity, TProperty)
    Implements IRowMapping(Of TEntity)

#Region " Constructor "
    Public Sub New(propertyExpression As System.Linq.Expressions.Expression(Of System.Func(Of TEntity, TProperty)), lineNumberConverter As System.Func(Of Integer, TProperty))
        ' A null argument is rejected here at construction, so it never surfaces later while rows
        ' are being mapped.
        If propertyExpression Is Nothing Then
            Throw New System.ArgumentNullException("propertyExpression")
        ElseIf lineNumberConverter Is Nothing Then
            Throw New System.ArgumentNullException("lineNumberConverter")
        End If

        Dim property_ = PropertyHelper.ExtractPropertyInfo(propertyExpression)
        ' The property is resolved once at construction rather than for every row.
        Me._Setter = New System.Action(Of TEntity, TProperty)(AddressOf property_.SetValue)

        Me._Converter = lineNumberConverter
    End Sub
#End Region

#Region " Mapping "
    Private ReadOnly _Setter As System.Action(Of TEntity, TProperty)
    Private ReadOnly _Converter As System.Func(Of Integer, TProperty)
    Protected Sub MapRow(ByRef entity As TEntity, ByRef row As TokenizedRow)
        ' Only the line number is read. The row's tokens are ignored.
        Dim value As TProperty = Me._Converter(row.LineNumber)
        Me._Setter(entity, value)
    End Sub
    Private Sub IRowMapping_MapRow(ByRef entity As TEntity, ByRef row As TokenizedRow) Implements IRowMapping(Of TEntity).MapRow
        ' The interface method only forwards, so code inside the class or a subclass can call the
        ' protected MapRow directly.
        MapRow(entity, row)
    End Sub
#End Region

End Class
End Namespace
