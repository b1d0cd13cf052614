' A file picker: set FileName, Filter and InitialDirectory, then ShowDialog returns a nullable
' Boolean outcome.
Imports System
Imports Microsoft.VisualBasic

Namespace Services

    Public Interface IOpenFileService

        Property FileName As String

        Property Filter As String

        Property InitialDirectory As String

        Function ShowDialog() As Boolean?

    End Interface

End Namespace
