' A folder picker with a path and description, shown by ShowDialog; callers must dispose it.
Imports System
Imports Microsoft.VisualBasic

Namespace Services

    Public Interface IOpenFolderService
        Inherits IDisposable


        Property FolderPath As String

        Property Description As String

        Function ShowDialog() As Boolean?

    End Interface

End Namespace
