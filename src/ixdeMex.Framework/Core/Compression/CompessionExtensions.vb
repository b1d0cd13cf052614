' Passes byte arrays straight to GZip.Zip and GZip.UnZip so callers can use plain module
' functions.
Namespace Core.Compression
    Public Module CompessionExtensions
        Public Function Expand(ByVal source() As Byte) As Byte()
            Return GZip.UnZip(source)
        End Function

        Public Function Compress(ByVal source() As Byte) As Byte()
            Return GZip.Zip(source)
        End Function
    End Module
End Namespace
