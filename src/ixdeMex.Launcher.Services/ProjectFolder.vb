Namespace ixdeMex.Launcher.Services
Public Class ProjectFolder
    Public Sub New()
        ' Starts with an empty list, so a new folder's Projects is not Nothing before it is saved
        ' or loaded.
        Projects = New List(Of Project)
    End Sub

    Public Overridable Property ID As Long

    Public Overridable Property Name As String

    Public Overridable Property Order As Integer

    Public Overridable Property Projects As IList(Of Project)
End Class
End Namespace
