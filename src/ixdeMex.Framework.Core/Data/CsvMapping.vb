' Base for mappings that turn tokenized CSV rows into header and entity objects. A derived class
' fills HeaderMappings and EntityMappings. Initialize then gets the header row so that any mapping
' needing column names can process it. GetHeader and GetEntity each create a fresh object through
' a factory and apply their mappings in collection order. Both collections share one string-type
' converter provider, which defaults to the invariant-culture provider.
Imports System.Linq.Expressions

Namespace Data
''' <summary>
''' Variant whose header is the raw token array; passing Nothing makes the base fall back to the
''' invariant-culture provider.
''' </summary>
Public MustInherit Class CsvMapping(Of TEntity)
    Inherits CsvMapping(Of TEntity, String())

#Region " Constructor "
    Protected Sub New()
        MyBase.New(Nothing)
    End Sub
#End Region

End Class

Public MustInherit Class CsvMapping(Of TEntity, THeader)
    Implements IEntityHeaderMapping(Of TEntity, THeader)

#Region " Constructor "
    ''' <summary>
    ''' One provider serves both collections, so a converter looked up for a header property and one
    ''' for an entity property come from the same registry.
    ''' </summary>
    Public Sub New(Optional typeConverterProvider As IStringTypeConverterProvider = Nothing)
        ' Create a default provider for both the header and the entity record
        typeConverterProvider = If(typeConverterProvider, New InvariantCultureStringTypeConverterProvider())
        _HeaderMappings = New RowMappingCollection(Of THeader)(typeConverterProvider)
        _EntityMappings = New RowMappingCollection(Of TEntity)(typeConverterProvider)
    End Sub
#End Region

#Region " Protected Variables "
    Private ReadOnly _TypeConverterProvider As IStringTypeConverterProvider
#End Region

#Region " Protected Properties "
    Private _HeaderMappings As RowMappingCollection(Of THeader)
    Protected ReadOnly Property HeaderMappings As RowMappingCollection(Of THeader)
        Get
            Return Me._HeaderMappings
        End Get
    End Property
    Private _EntityMappings As RowMappingCollection(Of TEntity)
    Protected ReadOnly Property EntityMappings As RowMappingCollection(Of TEntity)
        Get
            Return Me._EntityMappings
        End Get
    End Property
#End Region

#Region " Public Method "
    Public Sub Initialize(ByRef headerRow As TokenizedRow) _
        Implements IEntityHeaderMapping(Of TEntity, THeader).Initialize

        ' Header mappings are processed before entity mappings, and mappings that do not implement
        ' IRequireHeader are skipped.
        Dim mappings = Me.HeaderMappings.OfType(Of IRequireHeader).Concat(Me.EntityMappings.OfType(Of IRequireHeader))
        For Each item In mappings
            item.ProcessHeader(headerRow)
        Next

    End Sub

    Public Function GetHeader(ByRef row As TokenizedRow, headerFactory As Func(Of THeader)) As THeader Implements IEntityHeaderMapping(Of TEntity, THeader).GetHeader

        Dim header = headerFactory.Invoke

        ' Each mapping writes into the same header instance, so a later mapping that targets the
        ' same property overwrites an earlier one.
        For Each item In Me._HeaderMappings
            item.MapRow(header, row)
        Next

        Return header

    End Function

    Public Function GetEntity(ByRef row As TokenizedRow, entityFactory As Func(Of TEntity)) As TEntity Implements IEntityHeaderMapping(Of TEntity, THeader).GetEntity

        Dim entity = entityFactory.Invoke

        For Each item In Me._EntityMappings
            item.MapRow(entity, row)
        Next

        Return entity

    End Function

#End Region

End Class
End Namespace
