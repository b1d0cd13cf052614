Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Wraps another formatter with GZip compression: outgoing bytes from the inner formatter are
''' compressed, and incoming bytes are decompressed before the inner formatter parses them.
''' </summary>
Public Class GZipPayloadFormatter
    Implements IPayloadFormatter

    Private ReadOnly _InnerFormatter As IPayloadFormatter

    Public Sub New(ByVal innerFormatter As IPayloadFormatter)
        If (innerFormatter Is Nothing) Then
            Throw New ArgumentNullException("innerFormatter")
        End If

        _InnerFormatter = innerFormatter
    End Sub

    Public ReadOnly Property PayloadFormat As PayloadFormat = PayloadFormat.GZip Implements IPayloadFormatter.PayloadFormat

#Region " Public methods "
    Public Function FormatPayload(ByVal payloadTypes As IPayloadTypes, ByVal serializer As IPayloadSerializer, ByRef context As RpcContext) As Byte() Implements IPayloadFormatter.FormatPayload
        Dim uncompressedByteArray As Byte() = _InnerFormatter.FormatPayload(payloadTypes, serializer, context)
        Using ms As New MemoryStream(uncompressedByteArray)
            Using msZipCompressed As New MemoryStream()
                Using gzip As New GZipStream(msZipCompressed, CompressionMode.Compress)
                    ms.CopyTo(gzip)
                End Using
                ' ToArray runs only after the GZipStream has been disposed, because disposing
                ' writes the final compressed block. MemoryStream.ToArray still works after the
                ' GZipStream has closed the stream.
                Return msZipCompressed.ToArray()
            End Using
        End Using
    End Function

    Public Function UnformatPayload(ByVal payloadTypes As IPayloadTypes, ByVal serializer As IPayloadSerializer, ByVal bytes As Byte()) As RpcContext Implements IPayloadFormatter.UnformatPayload
        Dim uncompressedByteArray As Byte() = Nothing
        ' The filter catches failures only while uncompressedByteArray is still Nothing, which
        ' means during decompression. Errors from the inner parse after successful decompression
        ' propagate unchanged.
        Try
            Using ms As New MemoryStream(bytes)
                Using msunCompressed As New MemoryStream()
                    Using gzip As New GZipStream(ms, CompressionMode.Decompress)
                        gzip.CopyTo(msunCompressed)
                    End Using
                    uncompressedByteArray = msunCompressed.ToArray()
                    Return _InnerFormatter.UnformatPayload(payloadTypes, serializer, uncompressedByteArray)
                End Using
            End Using
        Catch ex As Exception When uncompressedByteArray Is Nothing
            ' Input that is not valid GZip is parsed as if it were already uncompressed.
            Return _InnerFormatter.UnformatPayload(payloadTypes, serializer, bytes)
        End Try

    End Function
#End Region

End Class
