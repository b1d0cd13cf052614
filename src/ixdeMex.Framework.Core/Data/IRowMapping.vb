' Maps one token, picked by a fixed column index, onto an entity property; the token is converted
' by a type converter and written through reflection. The extension method registers such a
' mapping in a row-mapping collection. It falls back to the collection's converter for the
' property type when none is passed. No header is involved, so the mapping applies to any row.
Imports System.Reflection
Imports System
Imports System.Linq.Expressions
Namespace Data

''' <summary>
''' Maps a column by column index
''' </summary>
''' <remarks></remarks>
Public Class ColumnIndexMapping(Of TEntity, TProperty)

    Implements IRowMapping(Of TEntity)

#Region "PrivateFields"

    Private ReadOnly _Setter As Action(Of TEntity, TProperty)
    Private ReadOnly _Converter As IStringTypeConverter(Of TProperty)
    Private _ColumnIndex As Int32

#End Region

#Region "Constructor"

    Public Sub New(propertyExpression As Expression(Of Func(Of TEntity, TProperty)), converter As IStringTypeConverter(Of TProperty), columnIndex As Int32)

        If propertyExpression Is Nothing Then Throw New ArgumentNullException("propertyExpression")
        If converter Is Nothing Then Throw New ArgumentNullException("converter")

        ' The property is resolved once here, and the setter closure reuses that PropertyInfo for
        ' every row.
        Dim property_info As PropertyInfo = Utilities.PropertyHelper.ExtractPropertyInfo(propertyExpression)
        _Setter = Sub(entity, value)
                      property_info.SetValue(entity, value)
                  End Sub
        _Converter = converter
        _ColumnIndex = columnIndex

    End Sub

#End Region

#Region "PublicProperties"

    Public ReadOnly Property ColumnIndex() As Int32
        Get
            Return _ColumnIndex
        End Get
    End Property

#End Region

#Region "ProtectedMethods"

    Protected Sub MapRow(ByRef entity As TEntity, ByRef row As TokenizedRow) Implements IRowMapping(Of TEntity).MapRow
        ' A negative index counts back from the end of the row: ColumnIndex -1 on a row of 5
        ' tokens gives index 4, and -2 gives 3.
        Dim index = If(ColumnIndex >= 0, ColumnIndex, row.Tokens.Length() + ColumnIndex)
        ' A row with too few tokens throws here instead of leaving the property unset.
        If row.Tokens.Length() <= index Then Throw New ArgumentOutOfRangeException("ColumnIndex", "tokens must be greater than length of column index")
        Dim token = row.Tokens(index)
        Dim value = _Converter.Convert(token)
        _Setter.Invoke(entity, value)
    End Sub

#End Region

End Class

Public Module ColumnIndexMappingExtensions

    <System.Runtime.CompilerServices.Extension>
    Public Sub PropertyFromIndex(Of T, TProperty)(collection As IRowMappingCollection(Of T),
                                           propertyExpression As Expression(Of Func(Of T, TProperty)),
                                           columnIndex As Integer,
                                           Optional converter As IStringTypeConverter(Of TProperty) = Nothing)
        ' An explicit converter wins; otherwise the collection supplies the converter it holds for
        ' TProperty.
        Dim conv = If(converter, collection.GetConverter(Of TProperty)())
        Dim mapping = New ColumnIndexMapping(Of T, TProperty)(propertyExpression, conv, columnIndex)
        collection.Add(mapping)
    End Sub

End Module

End Namespace
