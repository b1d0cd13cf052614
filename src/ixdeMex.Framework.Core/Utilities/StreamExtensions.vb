' Copies the rest of a stream, from its current position, into a new byte array through a
' MemoryStream.
Imports System.Runtime.CompilerServices
Imports System.IO

Namespace Utilities
    Public Module StreamExtensions
        <Extension>
        Public Function ToBytes(source As Stream) As Byte()
            Using dest = New MemoryStream()
                source.CopyTo(dest)
                Return dest.ToArray()
            End Using
        End Function
    End Module
End Namespace
