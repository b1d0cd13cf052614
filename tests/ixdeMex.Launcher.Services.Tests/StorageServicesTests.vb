Imports System.Globalization
Imports System.Threading
Imports System.IO
Imports Xunit

''' <summary>
''' VersionService, FileCacheService and SessionService on real SQLite files in a temp folder.
''' </summary>
Public Class StorageServicesTests

  <Fact>
  Public Async Function AddVersion_MovesTheDownload_AndTheVersionAndItsExecutableAreFound() As Task
    Using folder As New TempFolder
      ' VersionService keeps its rows in GeoExplorer.db and its version folders under the
      ' Application folder inside folder.Path.
      Dim versions As New VersionService(New SQLiteLegacySettingsSessionFactory(folder.File("GeoExplorer.db")), folder.Path)
      Dim temp = versions.GetTempPath()
      ' The executable written into the download folder is what GetVersionExecutablePathAsync must
      ' later find inside the version folder.
      File.WriteAllText(Path.Combine(temp, "GeoExplorer.exe"), "placeholder")
      ' A folder without its row does not count as a version.
      Directory.CreateDirectory(Path.Combine(folder.Path, "Application", "6.8.0.2"))

      versions.AddVersion("6.8.0.1", temp)

      Assert.True(versions.HasVersion("6.8.0.1"))
      Assert.False(versions.HasVersion("6.8.0.2"))
      Assert.False(Directory.Exists(temp))
      Assert.Equal(Path.Combine(folder.Path, "Application", "6.8.0.1", "GeoExplorer.exe"),
                   Await versions.GetVersionExecutablePathAsync("6.8.0.1"))
    End Using
  End Function

  <Fact>
  Public Sub FileCache_FindsAFileByHash_AndRecordsTheVersionThatUsedItLast()
    Using folder As New TempFolder
      Dim factory As New SQLiteFileCacheSessionFactory(folder.File("FileCache.db"))
      Dim cache As New FileCacheService(factory)
      ' The bytes include 0 and 255, so the round trip is checked at both ends of the byte range.
      Dim data As Byte() = {0, 1, 2, 254, 255}

      cache.AddFile("hash-1", "bin/GeoExplorer.exe", "6.8.0.1", data)

      ' Lookup goes by hash: an unknown hash returns Nothing, while the known hash is found even
      ' under a different version.
      Assert.Null(cache.GetFile("hash-2", "6.8.0.1"))
      Assert.Equal(data, cache.GetFile("hash-1", "6.8.0.2").Data)
      Using session = factory.Create
        Assert.Equal("6.8.0.2", session.Get(Of FileCache)("hash-1").Version)
      End Using
    End Using
  End Sub

  <Fact>
  Public Sub SessionService_Create_WritesASessionRow()
    Using folder As New TempFolder
      Dim factory As New SQLiteLegacySettingsSessionFactory(folder.File("GeoExplorer.db"))
      Dim sessions As New SessionService(factory)

      sessions.Create(New Session With {.ServerID = 3, .Version = "6.7.40.22242", .Username = "user", .PasswordHash = "hash",
                                        .ProjectID = 7, .WindowState = WindowState.Maximized, .WindowWidth = 800, .WindowHeight = 600})

      ' A second SessionService loads the row by the ID that Create set on CurrentSession, so the
      ' check goes through a separate service instance.
      Dim stored = New SessionService(factory).Load(sessions.CurrentSession.ID)
      Assert.Equal("user", stored.Username)
      Assert.Equal(7, stored.ProjectID)
      Assert.Equal(WindowState.Maximized, stored.WindowState)
      Assert.Equal(600, stored.WindowHeight)
    End Using
  End Sub

  <Fact>
  Public Sub ClientArguments_RoundTrip_KeepsFractionalWindowValues_InACommaDecimalCulture()
    Dim saved = Thread.CurrentThread.CurrentCulture
    ' de-DE writes decimals with a comma, so culture formatting would print 10.5 as "10,5"; the
    ' round trip must still return 10.5.
    Thread.CurrentThread.CurrentCulture = New CultureInfo("de-DE")
    Try
      Dim args As New ClientArguments With {.SessionVersion = 2, .SessionID = 42, .Username = "user", .Host = "h",
                                            .WindowState = WindowState.Maximized, .WindowLeft = 10.5, .WindowTop = 20.25,
                                            .WindowWidth = 800, .WindowHeight = 600, .DisableAnimation = True}
      ' Parse takes the same space-separated tokens that ToString produces.
      Dim parsed = ClientArguments.Parse(args.ToString().Split(" "c))
      Assert.Equal(10.5, parsed.WindowLeft)
      Assert.Equal(20.25, parsed.WindowTop)
      Assert.Equal(800.0, parsed.WindowWidth)
      Assert.Equal(600.0, parsed.WindowHeight)
      Assert.True(parsed.DisableAnimation)
    Finally
      ' The saved culture is restored in Finally so that later tests on this thread run under
      ' their usual culture.
      Thread.CurrentThread.CurrentCulture = saved
    End Try
  End Sub

End Class
