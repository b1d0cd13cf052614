Imports System.Reflection
Imports System
Imports System.Collections.Generic
Imports System.Linq.Expressions
Namespace Data

''' <summary>
''' Maps a range of columns by column index
''' </summary>
''' <remarks></remarks>
Public Class ColumnManyRangeMapping(Of TEntity, TProperty)

    Implements IRowMapping(Of TEntity)

#Region "PrivateFields"

    Private ReadOnly _Setter As Action(Of TEntity, List(Of TProperty))
    Private ReadOnly _Converter As IStringTypeConverter(Of TProperty)
    Private _StartIndex As Int32
    Private _EndIndex As Int32

#End Region

#Region "Constructor"

    Public Sub New(propertyExpression As Expression(Of Func(Of TEntity, List(Of TProperty))), converter As IStringTypeConverter(Of TProperty), startIndex As Int32, endIndex As Int32)

        If converter Is Nothing Then Throw New ArgumentNullException("converter")
        ' Only the start is checked; endIndex is interpreted against each row in MapRow.
        If startIndex < 0 Then Throw New ArgumentOutOfRangeException("startIndex", "must be greater than or equal to 0")

        _Converter = converter
        _StartIndex = startIndex
        _EndIndex = endIndex

        Dim property_info As PropertyInfo = Utilities.PropertyHelper.ExtractPropertyInfo(propertyExpression)
        _Setter = Sub(entity, value)
                      property_info.SetValue(entity, value)
                  End Sub


    End Sub

#End Region

#Region "PublicProperties"

    Public ReadOnly Property StartIndex() As Int32
        Get
            Return _StartIndex
        End Get
    End Property

    Public ReadOnly Property EndIndex() As Int32
        Get
            Return _EndIndex
        End Get
    End Property

#End Region

#Region "ProtectedMethods"

    Private Sub MapRow(ByRef entity As TEntity, ByRef row As TokenizedRow) Implements IRowMapping(Of TEntity).MapRow
        ' here we will calculate the number of items we are retreiving from the row
        ' if the end index is greater than 0, then we treat it as an actual column index
        '  otherwise if it is less than or equal to 0, then we call it an offest and so we add the values to the total token length

        Dim numberOfItems As Int32 = 0

        If EndIndex <= 0 Then
            ' then we have an offset from the end of the row
            numberOfItems = row.Tokens.Length() - StartIndex
            If EndIndex < 0 Then ' we have an offset so we apply it to the numberOfItems
                ' With 10 tokens, start 2 and end -1 give 7 items, indexes 2 to 8; end 0 would
                ' give 8 items.
                numberOfItems += EndIndex
            End If
        Else
            ' A positive end is exclusive: start 2 and end 5 map indexes 2, 3 and 4.
            numberOfItems = EndIndex - StartIndex
        End If

        ' A count of zero or less, such as end 2 with start 3, throws for that row.
        If numberOfItems < 1 Then Throw New ArgumentOutOfRangeException("numberOfItems", "must be greater than 0")


        ' Take stops at the end of the row, so a row shorter than the range yields fewer items
        ' without an error.
        Dim list = row.Tokens.Skip(StartIndex).Take(numberOfItems).Select(Function(x) _Converter.Convert(x)).ToList
        _Setter.Invoke(entity, list)
    End Sub

#End Region

End Class

End Namespace
