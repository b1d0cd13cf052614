' Stores downloaded application versions as folders under settingsPath\Application, each named by
' its version string, and records each one as an ApplicationVersion row through the legacy
' settings sessions. A download lands in a GUID-named folder from GetTempPath. AddVersion then
' renames that folder to the version name and inserts the row. A version counts as present only
' when both the folder and the row exist. The observable cache is filled on the first
' GetVersionsAsync call, and AddVersion and DeleteVersion update it only once it exists.
Imports System.IO
Imports DynamicData
Imports NHibernate.Linq

Namespace ixdeMex.Launcher.Services

  Public Class VersionService
    Implements IVersionService

    ''' <summary>
    ''' Stays Nothing until GetVersionsAsync first succeeds. Until then, the ?. calls in AddVersion
    ''' and DeleteVersion skip cache updates, and the first load reads the current rows from the
    ''' database anyway.
    ''' </summary>
    Private _Items As SourceCache(Of VersionInfo, Long)

    Private ReadOnly _SessionFactory As ILegacySettingsSessionFactory
    Private ReadOnly _VersionsPath As String
    Private Shared ReadOnly VersionFolder As String = "Application"

    Public Sub New(sessionFactory As ILegacySettingsSessionFactory, settingsPath As String)

      If sessionFactory Is Nothing Then Throw New ArgumentNullException(NameOf(sessionFactory))

      _SessionFactory = sessionFactory
      ' Example: a settingsPath of C:\Settings gives C:\Settings\Application as the root for all
      ' version folders.
      _VersionsPath = Path.Combine(settingsPath, VersionFolder)

    End Sub

    Private Function GetVersionDirectoryPath(version As String) As String

      ' Creates the Application root on every call so that moves and temp folders never meet a
      ' missing parent. The version folder itself is not created here.
      Directory.CreateDirectory(_VersionsPath)

      Return Path.Combine(_VersionsPath, version)

    End Function

    Public Function HasVersion(version As String) As Boolean Implements IVersionService.HasVersion

      Dim directoryExists As Boolean = Directory.Exists(GetVersionDirectoryPath(version))
      Dim cacheExists As Boolean = False

      Using Session = _SessionFactory.Create

        cacheExists = Session.Query(Of ApplicationVersion)().Any(Function(x) x.Version = version)

      End Using

      ' Both checks always run, and the result needs both. A folder plus a row gives True, and a
      ' missing folder or a missing row gives False.
      If directoryExists Then Return cacheExists

      Return False

    End Function

    Public Function GetTempPath() As String Implements IVersionService.GetTempPath

      ' A new GUID as the name keeps separate downloads apart and avoids colliding with any
      ' existing version folder.
      Dim versionPath As String = GetVersionDirectoryPath(Guid.NewGuid().ToString)

      Directory.CreateDirectory(versionPath)

      Return versionPath

    End Function

    Public Sub AddVersion(version As String, tempDirPath As String) Implements IVersionService.AddVersion

      ' The temp folder is checked before anything is moved or written, so a bad path leaves the
      ' disk and database untouched.
      If Not Directory.Exists(tempDirPath) Then
        Throw New Exception($"Version does not exist in temp path: {version} - {tempDirPath}")
      End If

      Dim versionPath As String = GetVersionDirectoryPath(version)

      ' Directory.Move throws if the version folder already exists, so a version already on disk
      ' cannot be added again, and in that case no row is written.
      Directory.Move(tempDirPath, versionPath)

      ' LastExecution and ExecutionAttempts keep their default values.
      Dim downloadedApplication As New ApplicationVersion With {.Version = version, .Downloaded = Date.Now}

      Using session = _SessionFactory.Create

        session.Save(downloadedApplication)

        ' Flush pushes the insert before the session is disposed. The ID used next as the cache
        ' key is the identity value that the database assigned.
        session.Flush

        _Items?.AddOrUpdate(New VersionInfo(downloadedApplication.ID, downloadedApplication.Version, versionPath))

      End Using

    End Sub

    Public Function GetVersionExecutablePathAsync(version As String) As Task(Of String) Implements IVersionService.GetVersionExecutablePathAsync

      ' Single throws unless the version folder holds exactly one .exe file, and only the top
      ' level of the folder is searched. Task.Run keeps the disk scan off the calling thread.
      Return Task.Run(Function() Directory.GetFiles(GetVersionDirectoryPath(version), "*.exe").Single)

    End Function

    Public Sub DeleteVersion(version As String) Implements IVersionService.DeleteVersion

      Using Session = _SessionFactory.Create

        ' Single throws when no row or more than one row has this version, and then neither the
        ' row nor the folder is removed.
        Dim item = Session.Query(Of ApplicationVersion).Single(Function(x) x.Version = version)

        Session.Delete(item)
        Session.Flush

        ' The cache is keyed by row ID, so the removal uses the ID read from the deleted row.
        _Items?.RemoveKey(item.ID)

      End Using

      Dim versionPath = GetVersionDirectoryPath(version)

      ' Deletion is recursive and is skipped when the folder is already gone. It runs after the
      ' row is removed, so a leftover folder without a row still reads as absent in HasVersion.
      If Directory.Exists(versionPath) Then
        Directory.Delete(versionPath, True)
      End If

    End Sub

    Public Async Function GetVersionsAsync() As Task(Of IObservableCache(Of VersionInfo, Long)) Implements IVersionService.GetVersionsAsync

      ' Later calls return this same cache instance without reading the database again.
      If _Items Is Nothing Then

        _Items = New SourceCache(Of VersionInfo, Long)(Function(x) x.ID)

        Try

          Using session = _SessionFactory.Create

            Dim all = Await session.Query(Of ApplicationVersion)().ToListAsync()

            ' Rows whose folder is missing stay in the database but are left out of the cache.
            ' Example: rows for 1.0 and 2.0 with only Application\2.0 on disk give a cache holding
            ' just 2.0.
            _Items.AddOrUpdate(all.
                                 Select(Function(x) (Item1:=x, Item2:=GetVersionDirectoryPath(x.Version))).
                                 Where(Function(x) Directory.Exists(x.Item2)).
                                 Select(Function(x) New VersionInfo(x.Item1.ID, x.Item1.Version, x.Item2)))

          End Using

        Catch

          ' Resetting the cache to Nothing lets the next call retry the load instead of returning
          ' a half-filled cache, and the original exception is then rethrown.
          _Items = Nothing
          Throw

        End Try

      End If

      Return _Items

    End Function

  End Class

End Namespace
