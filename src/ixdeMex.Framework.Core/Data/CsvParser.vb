' Reads a stream line by line as a Reactive sequence, drops blank lines, and splits and numbers
' each remaining line; the generic subclass maps these rows into objects. The shared Create
' factories build the generic parser and supply a comma-splitting tokenizer when none is given.
' ReadLines feeds TokenizeLines, and the header flag starts True.
Imports System.IO
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq

Namespace Data

Public Class CsvParser

#Region "Fiels"

    Private _Tokenizer As ITokenizer
    Private _HasHeader As Boolean = True

#End Region

#Region "Factory"

    ''' <summary>
    ''' For types with a parameterless constructor, wraps New TEntity and New THeader as factories
    ''' and hands off to the overload below.
    ''' </summary>
    Public Shared Function Create(Of TEntity As {New}, THeader As {New})(mapping As IEntityHeaderMapping(Of TEntity, THeader),
                    Optional tokenizer As ITokenizer = Nothing
                    ) As CsvParser(Of TEntity, THeader)
        Return Create(mapping, Function() New TEntity, Function() New THeader, tokenizer)
    End Function

    Public Shared Function Create(Of TEntity, THeader)(mapping As IEntityHeaderMapping(Of TEntity, THeader),
                                                   entityFactory As Func(Of TEntity),
                                                   headerFactory As Func(Of THeader),
                                                   Optional tokenizer As ITokenizer = Nothing
                                                   ) As CsvParser(Of TEntity, THeader)
        ' A null tokenizer is replaced by a StringSplitTokenizer splitting on commas, so callers
        ' of Create never hit the constructor's null check for it.
        tokenizer = If(tokenizer, New StringSplitTokenizer(True, ","c))
        Return New CsvParser(Of TEntity, THeader)(tokenizer, mapping, entityFactory, headerFactory)
    End Function

#End Region

#Region "Constructors"

    Protected Sub New(tokenizer As ITokenizer)
        If tokenizer Is Nothing Then Throw New ArgumentNullException("tokenizer")
        _Tokenizer = tokenizer
    End Sub

#End Region

#Region "PublicProperties"

    Public ReadOnly Property Tokenizer() As ITokenizer
        Get
            Return _Tokenizer
        End Get
    End Property

    Public ReadOnly Property HasHeader() As Boolean
        Get
            Return _HasHeader
        End Get
    End Property

#End Region

#Region "PublicMethods"

    Public Function ReadLines(dataStream As Stream, Optional progress As IProgress(Of Double) = Nothing) As IObservable(Of String)
        ' Observable.Using opens a StreamReader for each subscription and disposes it when the
        ' sequence completes, errors or is unsubscribed. Disposing a StreamReader closes the
        ' stream it wraps, so dataStream is closed afterwards.
        Dim lineObservable = Observable.Using(
        Function()
            Return New System.IO.StreamReader(dataStream)
        End Function,
        Function(reader As StreamReader)
            ' Progress is the fraction of the stream's bytes consumed, e.g. Position 512 of Length
            ' 2048 reports 0.25. It is reported after each line and skipped when progress is
            ' Nothing. The reader buffers, so Position can run ahead of the lines already emitted.
            Return GetLine(reader).ToObservable().[Do](Sub() progress?.Report(reader.BaseStream.Position / reader.BaseStream.Length))
        End Function
        )
        Return lineObservable
    End Function

    Public Function TokenizeLines(dataStream As Stream, Optional progress As IProgress(Of Double) = Nothing) As IObservable(Of TokenizedRow)
        Dim lines = ReadLines(dataStream, progress)
        ' Blank and whitespace-only lines are dropped before numbering, so the index given to
        ' Select counts kept lines only: for lines "a,b", "", "c,d" the rows get numbers 1 and 2.
        Return lines.Where(
        Function(x As String)
            Return Not String.IsNullOrWhiteSpace(x)
        End Function).Select(
        Function(x As String, i As Integer)
            Dim tokens = Tokenizer.Tokenize(x)
            Return New TokenizedRow(i + 1, tokens)
        End Function)
    End Function

    ''' <summary>
    ''' Lazily yields one line per ReadLine until EndOfStream, so nothing is read until the
    ''' observable is subscribed.
    ''' </summary>
    Private Iterator Function GetLine(reader As StreamReader) As IEnumerable(Of String)
        While Not reader.EndOfStream
            Yield reader.ReadLine()
        End While
    End Function

#End Region

End Class

End Namespace
