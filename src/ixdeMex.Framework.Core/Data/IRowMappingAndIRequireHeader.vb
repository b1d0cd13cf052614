' Maps one column, found by its header text, onto an entity property. The header row is handled
' first and fixes the column's position. Every later row converts the token at that position and
' writes it through a setter built once from the property expression. The extension method
' registers the mapping, using the collection's converter for the property type unless one is
' given.
Imports System
Imports System.Text
Imports System.Reflection
Imports System.Linq.Expressions
Imports System.Array

Namespace Data

''' <summary>
''' Maps a column by header name
''' </summary>
''' <remarks></remarks>
Public Class ColumnHeaderNameMapping(Of TEntity, TProperty)

    Implements IRowMapping(Of TEntity), IRequireHeader

#Region "PrivateFields"

    Private ReadOnly _Setter As Action(Of TEntity, TProperty)
    Private ReadOnly _Converter As IStringTypeConverter(Of TProperty)
    Private _ColumnName As String
    ''' <summary>
    ''' Starts at -1 so a row mapped before any header was processed throws instead of reading
    ''' column 0.
    ''' </summary>
    Private _ColumnIndex As Int32 = -1

#End Region

#Region "Constructor"

    Public Sub New(propertyExpression As Expression(Of Func(Of TEntity, TProperty)), converter As IStringTypeConverter(Of TProperty), columnName As String)
        If propertyExpression Is Nothing Then Throw New ArgumentNullException("propertyExpression")
        If converter Is Nothing Then Throw New ArgumentNullException("converter")

        Dim property_info As PropertyInfo = Utilities.PropertyHelper.ExtractPropertyInfo(propertyExpression)
        _Setter = Sub(entity, value)
                      property_info.SetValue(entity, value)
                  End Sub
        _Converter = converter
        _ColumnName = columnName
    End Sub

#End Region

#Region "PublicProperties"

    Public ReadOnly Property ColumnName() As String
        Get
            Return _ColumnName
        End Get
    End Property

    Public ReadOnly Property ColumnIndex() As Int32
        Get
            Return _ColumnIndex
        End Get
    End Property

#End Region

#Region "ProtectedMethods"

    Protected Sub ProcessHeader(ByRef row As TokenizedRow) Implements IRequireHeader.ProcessHeader
        ' Array.IndexOf uses default string equality, so the match is exact and case-sensitive. An
        ' absent name gives -1, and every later MapRow throws; a later header overwrites the
        ' position.
        _ColumnIndex = IndexOf(row.Tokens, ColumnName)
    End Sub

    Protected Sub MapRow(ByRef entity As TEntity, ByRef row As TokenizedRow) Implements IRowMapping(Of TEntity).MapRow
        ' Rejects both an unresolved column (-1) and a data row shorter than the header, e.g.
        ' column 3 on a 3-token row.
        If ColumnIndex < 0 OrElse row.Tokens.Length() <= ColumnIndex Then Throw New ArgumentOutOfRangeException("ColumnIndex", "tokens must be greater than length of column index")
        Dim token = row.Tokens(ColumnIndex)
        Dim value = _Converter.Convert(token)
        _Setter.Invoke(entity, value)
    End Sub

#End Region

End Class

Public Module ColumnNameMappingExtensions

    <System.Runtime.CompilerServices.Extension>
    Public Sub PropertyFromHeaderName(Of T, TProperty)(collection As IRowMappingCollection(Of T),
                                           propertyExpression As Expression(Of Func(Of T, TProperty)),
                                           columnName As String,
                                           Optional converter As IStringTypeConverter(Of TProperty) = Nothing)
        Dim conv = If(converter, collection.GetConverter(Of TProperty)())
        Dim mapping = New ColumnHeaderNameMapping(Of T, TProperty)(propertyExpression, conv, columnName)
        collection.Add(mapping)
    End Sub

End Module

End Namespace
