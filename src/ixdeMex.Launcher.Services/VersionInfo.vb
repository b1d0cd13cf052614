' Immutable snapshot of an installed version: its database ID, version string and folder path.
' VersionService holds these in its cache keyed by ID.
Namespace ixdeMex.Launcher.Services

  Public Structure VersionInfo

    Public Sub New(id As Long, version As String, path As String)

      _ID = id
      _Version = version
      _Path = path

    End Sub

    Public ReadOnly Property ID As Long

    Public ReadOnly Property Version As String

    Public ReadOnly Property Path As String

  End Structure

End Namespace
