' Turns a stream of CSV text into an observable of mapped rows by layering an entity/header
' mapping over the base parser's tokenizing pipeline. Each tokenized row goes through the mapping.
' When the parser has a header, row 1 initializes the mapping and becomes a header object built
' from the header factory. Every other row becomes an entity built from the entity factory.
Imports System.IO
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq

Namespace Data

Public Class CsvParser(Of TEntity, THeader)

    Inherits CsvParser

#Region "PrivateFields"

    Private ReadOnly _EntityFactory As Func(Of TEntity)
    Private ReadOnly _HeaderFactory As Func(Of THeader)
    Private _Mapping As IEntityHeaderMapping(Of TEntity, THeader)

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Friend, so instances come from the shared Create factories; all three dependencies are
    ''' required, and a null one throws before any field is set.
    ''' </summary>
    Friend Sub New(tokenizer As ITokenizer,
                         mapping As IEntityHeaderMapping(Of TEntity, THeader),
                         entityFactory As Func(Of TEntity),
                         headerFactory As Func(Of THeader))
        MyBase.New(tokenizer)
        If mapping Is Nothing Then Throw New ArgumentNullException("mapping")
        If entityFactory Is Nothing Then Throw New ArgumentNullException("entityFactory")
        If headerFactory Is Nothing Then Throw New ArgumentNullException("headerFactory")

        _Mapping = mapping
        _EntityFactory = entityFactory
        _HeaderFactory = headerFactory
    End Sub

#End Region

#Region "PublicProperties"

    Public ReadOnly Property Mapping() As IEntityHeaderMapping(Of TEntity, THeader)
        Get
            Return _Mapping
        End Get
    End Property

#End Region

#Region "PublicMethods"

    Public Function MapLines(dataStream As Stream, Optional progress As IProgress(Of Double) = Nothing) As IObservable(Of MappedRow(Of TEntity, THeader))
        TokenizeLines(dataStream, progress)

        Return TokenizeLines(dataStream, progress).Select(
        Function(row)
            ' Line numbers count non-blank lines from 1, so the header is the first non-blank
            ' line. Initialize runs on it before GetHeader and, since rows arrive in order, before
            ' any entity row is mapped.
            If row.LineNumber = 1 AndAlso Me.HasHeader Then
                Mapping.Initialize(row)
                Dim header = Mapping.GetHeader(row, _HeaderFactory)
                Return New MappedRow(Of TEntity, THeader)(row.LineNumber, header)
            Else
                Dim entity = Mapping.GetEntity(row, _EntityFactory)
                Return New MappedRow(Of TEntity, THeader)(row.LineNumber, entity)
            End If
        End Function)
    End Function

#End Region

End Class

End Namespace
