' Extension helpers for the file system and for reading streams. A directory's size is summed
' recursively over its files, and an async wrapper runs the same walk on the thread pool. Streams
' can be turned into observables of text lines or of byte chunks. Both observables report progress
' as the stream's position divided by its length. Each chunk is wrapped in a StreamReadInfo that
' records where it sits in the stream.
Imports ixdeMex.Framework.Core
Imports System.IO
Imports System.Threading.Tasks
Imports System.Reactive.Linq
Imports System.Reactive.Disposables
Imports System.Runtime.CompilerServices

Namespace Global.System.IO
Public Module DirectoryInfoExtensions

    ''' <summary>
    ''' Adds the byte length of every file directly in d, then recurses into each subdirectory. For
    ''' example, files of 100 and 200 bytes plus a subfolder holding 50 bytes give 350, and an empty
    ''' tree gives 0.
    ''' </summary>
    <Extension>
    Public Function CalculateDirectorySize(d As DirectoryInfo) As Long
        Dim Size As Long = 0
        For Each Item As FileInfo In d.GetFiles
            Size += Item.Length
        Next
        For Each Item As DirectoryInfo In d.GetDirectories
            Size += CalculateDirectorySize(Item)
        Next
        Return Size
    End Function

    ''' <summary>
    ''' Runs the same recursive walk on the thread pool so the caller is not blocked, and any
    ''' exception from the walk surfaces through the returned task.
    ''' </summary>
    <Extension>
    Public Function CalculateDirectorySizeAsync(d As DirectoryInfo) As Task(Of Long)
        Return Task.Run(Function() CalculateDirectorySize(d))
    End Function

End Module

Public Module StreamExtensions

#Region " Byte Operations "

    <Extension>
    Public Function WhenLineRead(dataStream As Stream,
                                 Optional progress As IProgress(Of Double) = Nothing) As IObservable(Of String)

        ' A StreamReader is created for each subscription, and Observable.Using disposes it when
        ' the sequence completes, fails or is unsubscribed.
        Return Observable.Using(Of String, StreamReader)(
            Function() As StreamReader
                progress?.Report(0)
                Return New StreamReader(dataStream)
            End Function,
            Function(reader) ReadLine(reader).ToObservable.
                                              Do(Sub()
                                                     ' Progress is the base stream's position over its
                                                     ' length, so 512 of 2048 bytes gives 0.25. Because
                                                     ' the reader buffers ahead, this figure tracks bytes
                                                     ' pulled into the reader rather than lines emitted.
                                                     progress?.Report(reader.BaseStream.Position /
                                                                      reader.BaseStream.Length)
                                                 End Sub))
    End Function

    ''' <summary>
    ''' Tries to read from a stream.
    ''' </summary>
    ''' <param name="dataStream">The stream.</param>
    ''' <param name="buffer">The buffer.</param>
    ''' <param name="offset">The offset.</param>
    ''' <param name="count">The amount of bytes to read.</param>
    ''' <returns></returns>
    <System.Runtime.CompilerServices.Extension>
    Public Function TryRead(dataStream As Stream, buffer As Byte(), offset As Integer, count As Integer, ByRef bytesRead As Integer) As Boolean
        ' Stream.Read returns 0 only at end of stream when count is positive, so False means
        ' nothing remains. A short but nonzero read still returns True.
        bytesRead = dataStream.Read(buffer, offset, count)
        Return bytesRead <> 0
    End Function

    ''' <summary>
    ''' The whole stream is read synchronously inside the Subscribe call, emitting one
    ''' StreamReadInfo per Read and completing at end of stream.
    ''' </summary>
    <Extension>
    Public Function WhenReadToBuffer(dataStream As Stream,
                                     bufferSize As Integer,
                                     Optional progress As IProgress(Of Double) = Nothing) As IObservable(Of StreamReadInfo)
        Return Observable.Create(Of StreamReadInfo)(Function(obs As IObserver(Of StreamReadInfo))
                                                        progress?.Report(0)
                                                        Dim Buffer(bufferSize - 1) As Byte
                                                        Dim BytesRead As Integer = 0
                                                        Do While dataStream.TryRead(Buffer, 0, Buffer.Length, BytesRead)
                                                            ' A short read shrinks the buffer, so the emitted
                                                            ' array's length matches the bytes actually read.
                                                            If BytesRead < Buffer.Length Then
                                                                Array.Resize(Buffer, BytesRead)
                                                            End If
                                                            ' Position is taken after the read, so it marks the
                                                            ' end of this chunk.
                                                            obs.OnNext(New StreamReadInfo(Buffer, BytesRead, dataStream.Position))
                                                            progress?.Report(dataStream.Position / dataStream.Length)
                                                        Loop
                                                        obs.OnCompleted()
                                                        Return Disposable.Empty
                                                    End Function)
    End Function

    ''' <summary>
    ''' Lazily yields lines until EndOfStream, so ToObservable pulls one line at a time.
    ''' </summary>
    Private Iterator Function ReadLine(reader As StreamReader) As IEnumerable(Of String)
        Do Until reader.EndOfStream
            Yield reader.ReadLine()
        Loop
    End Function

#End Region

End Module

''' <summary>
''' Holds one chunk read from a stream: the bytes, how many were read, and the stream position after
''' the read.
''' </summary>
Public Structure StreamReadInfo

    Public Sub New(buffer As Byte(), bytesRead As Long, position As Long)
        _Buffer = buffer
        _BytesRead = bytesRead
        _Position = position
    End Sub

    Public ReadOnly Property Buffer As Byte()

    Public ReadOnly Property BytesRead As Long

    Public ReadOnly Property Position As Long

    ''' <summary>
    ''' Gives the chunk's start offset, derived from its end position. For example, Position 4096
    ''' after reading 1024 bytes gives Index 3072.
    ''' </summary>
    Public ReadOnly Property Index As Long
        Get
            Return Position - BytesRead
        End Get
    End Property

End Structure

End Namespace
