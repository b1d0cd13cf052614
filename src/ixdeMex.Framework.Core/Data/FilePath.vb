' Wraps a file path string. None has a Nothing location, Exists checks the disk on each read, and
' a FilePath converts implicitly to String.
Namespace Data
Public Structure FilePath
    Public Shared Property None As New FilePath

    Public Sub New(location As String)
        _Location = location
    End Sub

    Public ReadOnly Property Location As String

    Public ReadOnly Property Exists As Boolean
        Get
            Return Global.System.IO.File.Exists(Location)
        End Get
    End Property

    Public Shared Widening Operator CType(filePath As FilePath) As String
        Return filePath.Location
    End Operator
End Structure
End Namespace
