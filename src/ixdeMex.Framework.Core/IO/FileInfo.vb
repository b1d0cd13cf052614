' Declares a FileInfo type whose constructor takes a path and a size.
Namespace IO

    Public Class FileInfo

        Public Sub New(filePath As String, fileSize As Long)

        End Sub

    End Class

End Namespace
