' Compresses and decompresses whole byte arrays in memory with GZipStream, copying between two
' MemoryStreams and returning the result as a new array.
Imports System.IO.Compression
Imports System.IO

Namespace Core.Compression
    Public Class GZip
        Public Shared Function Zip(ByVal rawData() As Byte) As Byte()
            Dim gzBuffer() As Byte = Nothing
            Using ms As New MemoryStream(rawData.ToArray)
                Using ms2 As New MemoryStream
                    Using zipStream As New GZipStream(ms2, CompressionMode.Compress)
                        ms.CopyTo(zipStream)
                    End Using
                    ' The array is read only after the GZipStream is disposed, because disposal
                    ' flushes the final block and footer into ms2; reading earlier would give
                    ' truncated output.
                    gzBuffer = ms2.ToArray
                End Using
            End Using
            Return gzBuffer
        End Function

        Public Shared Function UnZip(ByVal zipData() As Byte) As Byte()
            Dim rawData() As Byte = Nothing
            Using ms As New MemoryStream(zipData)
                Using ms2 As New MemoryStream
                    Using zipStream As New GZipStream(ms, CompressionMode.Decompress)
                        zipStream.CopyTo(ms2)
                    End Using
                    rawData = ms2.ToArray
                End Using
            End Using
            Return rawData
        End Function
    End Class
End Namespace
