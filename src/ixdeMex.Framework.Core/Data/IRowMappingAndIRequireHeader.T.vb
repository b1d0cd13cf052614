' Maps every column whose header passes a filter into a list property of the entity. The header
' row is processed first and records the indexes of matching columns. Each later row converts the
' tokens at those indexes, in column order, and sets the whole list through reflection. The two
' extension overloads register the mapping with either a type converter, or the collection's
' default one, or a plain conversion delegate.
Imports System.Reflection
Imports System
Imports System.Collections.Generic
Imports System.Linq.Expressions

Namespace Data

''' <summary>
''' Maps the columns whose header matches a filter
''' </summary>
''' <remarks></remarks>
Public Class ColumnManyHeaderFilterMapping(Of TEntity, TProperty)

    Implements IRowMapping(Of TEntity), IRequireHeader

#Region "PrivateFields"

    Private ReadOnly _Setter As Action(Of TEntity, List(Of TProperty))
    Private ReadOnly _Converter As IStringTypeConverter(Of TProperty)
    ''' <summary>
    ''' Filled by ProcessHeader and read by MapRow, so each data row is mapped against the last
    ''' header processed. Until a header is processed the list is empty, and rows map to empty
    ''' lists.
    ''' </summary>
    Private ReadOnly _ValidIndexes As New List(Of Integer)
    Private _Filter As Func(Of Integer, String, Boolean)

#End Region

#Region "Constructor"

    Public Sub New(propertyExpression As Expression(Of Func(Of TEntity, List(Of TProperty))), converter As IStringTypeConverter(Of TProperty), filter As Func(Of Integer, String, Boolean))
        If converter Is Nothing Then Throw New ArgumentNullException("converter")
        If filter Is Nothing Then Throw New ArgumentNullException("filter")

        _Converter = converter
        _Filter = filter

        ' Resolved once and reused by the setter closure for every row; each row assigns a fresh
        ' list rather than filling an existing one.
        Dim property_info As PropertyInfo = Utilities.PropertyHelper.ExtractPropertyInfo(propertyExpression)
        _Setter = Sub(entity, value)
                      property_info.SetValue(entity, value)
                  End Sub
    End Sub

#End Region

#Region "PublicProperties"

    Public ReadOnly Property Filter() As Func(Of Integer, String, Boolean)
        Get
            Return _Filter
        End Get
    End Property

#End Region

#Region "ProtectedMethods"

    Public Sub ProcessHeader(ByRef row As TokenizedRow) Implements IRequireHeader.ProcessHeader
        ' Cleared first so a second header replaces the earlier column choice instead of adding to
        ' it.
        _ValidIndexes.Clear()

        For index = 0 To row.Tokens.Length - 1
            Dim token = row.Tokens(index)
            ' The filter sees both the column index and the header text: for header "Id","Q1","Q2"
            ' and a filter accepting text that starts with "Q", indexes 1 and 2 are kept.
            If Filter.Invoke(index, token) Then
                _ValidIndexes.Add(index)
            End If
        Next
    End Sub

    Private Sub MapRowUnboxed(ByRef entity As TEntity, ByRef row As TokenizedRow) Implements IRowMapping(Of TEntity).MapRow
        Dim list = New List(Of TProperty)

        ' Indexes come from the header row, so a data row with fewer tokens than the highest kept
        ' index throws when Tokens is indexed.
        For Each index In _ValidIndexes
            Dim token = row.Tokens(index)
            Dim value = _Converter.Convert(token)
            list.Add(value)
        Next

        _Setter.Invoke(entity, list)
    End Sub

#End Region

End Class

Public Module ColumnManyHeaderFilterMappingExtensions

    ' selects any columns that match the criteria in the filter (column index, column value)
    <System.Runtime.CompilerServices.Extension>
    Public Sub PropertyFromManyUsingHeaderFilter(Of T, TProperty)(collection As IRowMappingCollection(Of T),
                                           propertyExpression As Expression(Of Func(Of T, List(Of TProperty))),
                                           filter As Func(Of Int32, String, Boolean),
                                           Optional converter As IStringTypeConverter(Of TProperty) = Nothing)
        Dim conv = If(converter, collection.GetConverter(Of TProperty))
        Dim mapping = New ColumnManyHeaderFilterMapping(Of T, TProperty)(propertyExpression, conv, filter)
        collection.Add(mapping)
    End Sub

    ' selects any columns that match the criteria in the filter (column index, column value)
    <System.Runtime.CompilerServices.Extension>
    Public Sub PropertyFromManyUsingHeaderFilter(Of T, TProperty)(collection As IRowMappingCollection(Of T),
                                           propertyExpression As Expression(Of Func(Of T, List(Of TProperty))),
                                           filter As Func(Of Int32, String, Boolean),
                                           converter As Func(Of String, TProperty))

        ' Wraps the delegate in a DelegateTypeConverter so the mapping only deals with the
        ' converter interface.
        Dim conv = New DelegateTypeConverter(Of TProperty)(converter)
        Dim mapping = New ColumnManyHeaderFilterMapping(Of T, TProperty)(propertyExpression, conv, filter)
        collection.Add(mapping)
    End Sub

End Module

End Namespace
