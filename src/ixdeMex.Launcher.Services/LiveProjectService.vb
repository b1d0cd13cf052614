Imports ixdeMex.Framework.Core.Data
Imports System.Reactive.Linq

Namespace ixdeMex.Launcher.Services
Public Class LiveProjectService
Implements ILiveProjectService

    ''' <summary>
    ''' The same block size is passed to GetFileList and GetFileBlock, so the BlockCount the server
    ''' reports for each file matches the blocks requested later.
    ''' </summary>
    Private Shared ReadOnly BlockSize As Int32 = 64000

    Private ReadOnly _Proxy As ILauncherProxy
    Private ReadOnly _VersionService As IVersionService
    Private ReadOnly _FileCacheService As IFileCacheService
    Private ReadOnly _WindowService As IWindowService

    ''' <summary>
    ''' All four dependencies are checked here, so the rest of the class uses them without null
    ''' checks.
    ''' </summary>
    Sub New(proxy As ILauncherProxy, versionService As IVersionService, fileCacheService As IFileCacheService, _
            windowService As IWindowService)
        If (proxy Is Nothing) Then Throw New ArgumentNullException("proxy")
        If (versionService Is Nothing) Then Throw New ArgumentNullException("versionService")
        If (fileCacheService Is Nothing) Then Throw New ArgumentNullException("fileCacheService")
        If (windowService Is Nothing) Then Throw New ArgumentNullException("windowService")

        _Proxy = proxy
        _VersionService = versionService
        _FileCacheService = fileCacheService
        _WindowService = windowService
    End Sub

    Public ReadOnly Property WhenProjectNameUpdated As IObservable(Of String) Implements ILiveProjectService.WhenProjectNameUpdated
        Get
            ' Each Get returns a new observable that attaches a handler to the proxy event only
            ' when subscribed and removes it on dispose, so every subscriber gets its own handler.
            Return Observable.FromEvent(Of ILauncherProxy.ProjectNameUpdatedEventHandler, String)(
                Sub(x)
                    AddHandler _Proxy.ProjectNameUpdated, x
                End Sub,
                Sub(x)
                    RemoveHandler _Proxy.ProjectNameUpdated, x
                End Sub)
        End Get
    End Property

    Public ReadOnly Property WhenActiveAlarmsUpdated As IObservable(Of List(Of GeoServer.GeoExplorerServerSelector.Types.LauncherAlarmInfoDTO)) Implements ILiveProjectService.WhenActiveAlarmsUpdated
        Get
            Return Observable.FromEvent(Of ILauncherProxy.ProjectActiveAlarmEventsUpdatedEventHandler, List(Of GeoServer.GeoExplorerServerSelector.Types.LauncherAlarmInfoDTO))(
                Sub(x)
                    AddHandler _Proxy.ProjectActiveAlarmEventsUpdated, x
                End Sub,
                Sub(x)
                    RemoveHandler _Proxy.ProjectActiveAlarmEventsUpdated, x
                End Sub)
        End Get
    End Property

    Public ReadOnly Property WhenConnectedUsersUpdated As IObservable(Of List(Of GeoServer.GeoExplorerServerSelector.Types.LauncherUserDTO)) Implements ILiveProjectService.WhenConnectedUsersUpdated
        Get
            Return Observable.FromEvent(Of ILauncherProxy.ProjectConnectedUsersUpdatedEventHandler, List(Of GeoServer.GeoExplorerServerSelector.Types.LauncherUserDTO))(
                Sub(x)
                    AddHandler _Proxy.ProjectConnectedUsersUpdated, x
                End Sub,
                Sub(x)
                    RemoveHandler _Proxy.ProjectConnectedUsersUpdated, x
                End Sub)
        End Get
    End Property

    Public ReadOnly Property WhenServerUptimeUpdated As IObservable(Of Long) Implements ILiveProjectService.WhenServerUptimeUpdated
        Get
            Return Observable.FromEvent(Of ILauncherProxy.ServerUptimeUpdatedEventHandler, Long)(
                Sub(x)
                    AddHandler _Proxy.ServerUptimeUpdated, x
                End Sub,
                Sub(x)
                    RemoveHandler _Proxy.ServerUptimeUpdated, x
                End Sub)
        End Get
    End Property

    Public ReadOnly Property WhenIsConnectedUpdated As IObservable(Of Boolean) Implements ILiveProjectService.WhenIsConnectedUpdated
        Get
            ' Connecting is an in-between state and is dropped, so subscribers get True for
            ' Connected and False for any other status.
            Return Observable.FromEvent(Of ILauncherProxy.ConnectionStatusChangedEventHandler, LauncherConnectionStatus)(
                Sub(x)
                    AddHandler _Proxy.ConnectionStatusChanged, x
                End Sub,
                Sub(x)
                    RemoveHandler _Proxy.ConnectionStatusChanged, x
                End Sub).
                Where(Function(x) x <> LauncherConnectionStatus.Connecting).
                Select(Function(x) x = LauncherConnectionStatus.Connected)
        End Get
    End Property

    Public Sub Connect(host As String, proxyMode As Services.ProxyMode, proxyHost As String, proxyUsername As String, proxyPassword As String) Implements ILiveProjectService.Connect
        ' Returns at once while the connect runs on the thread pool; an exception from the proxy
        ' is not passed back to the caller, and the outcome is seen through
        ' WhenIsConnectedUpdated.
        Task.Run(Sub() _Proxy.Connect(host, proxyMode, proxyHost, proxyUsername, proxyPassword, False))
    End Sub

    Public Sub Disconnect() Implements ILiveProjectService.Disconnect
        ' Any exception from the proxy is caught and dropped, so Disconnect never throws to its
        ' caller.
        Try
            _Proxy.Disconnect()
        Catch ex As Exception
        End Try
    End Sub

    Public Function InitializeProjectAsync(server As Server) As System.Threading.Tasks.Task(Of GeoServer.GeoExplorerServerSelector.Types.LauncherServerInfoDTO) Implements ILiveProjectService.InitializeProjectAsync
        Return Task.Run(Function()
            ' In relay mode the relay is initialized with the project GUID before server info is
            ' requested with the server's default credentials.
            If (server.ProxyMode = ProxyMode.Relay) Then
                _Proxy.InitializeRelay(server.ProxyProjectGUID)
            End If

            Return _Proxy.GetServerInfo(server.DefaultUsername, server.DefaultPasswordHash, server.ProjectID)
        End Function)
    End Function

    Public Function TestLoginAsync(username As String, passwordHash As String) As Threading.Tasks.Task Implements ILiveProjectService.TestLoginAsync
        ' The returned task faults if the proxy's TestLogin throws, so awaiting it tells the
        ' caller whether the login worked.
        Return Task.Run(Sub() _Proxy.TestLogin(username, passwordHash))
    End Function

    Public Function HasRequiredVersionAsync(version As String) As System.Threading.Tasks.Task(Of Boolean) Implements ILiveProjectService.HasRequiredVersionAsync
        Return Task.Run(Function() _VersionService.HasVersion(version))
    End Function

    ''' <summary>
    ''' Fetches the file list, gets each file from the cache or by block download, writes it under
    ''' the version service's temp path, then registers that folder with AddVersion; progress runs
    ''' from 0 to 1, and each file gets an equal share whatever its size, so 4 files give 0.25 each
    ''' and after two files it reports 0.5 with "2/4".
    ''' </summary>
    Private Sub DownloadRequiredVersion(version As String, progress As IProgress(Of ProgressPercent))
        If (Not progress Is Nothing) Then
            progress.Report(0)
        End If

        Dim tempPath = _VersionService.GetTempPath()

        'Request the file list from the server
        Dim serverFileList = _Proxy.GetFileList(BlockSize)

        'Enumerate all the files
        Dim totalBlockCount = serverFileList.Sum(Function(x) x.BlockCount)

        If (Not progress Is Nothing) Then
            progress.Report(0, $"0/{serverFileList.Count}")
        End If
        Dim currentFileIndex = 0
        ' An empty list gives Infinity here as a Double, but the loop then does not run and only
        ' the final report of 1 with "0/0" is made.
        Dim percentPerFile As Double = 1 / serverFileList.Count

        For Each info In serverFileList
            'Get the file data (cache or download)
            Dim fileBytes = GetFileBytes(version, info, progress, percentPerFile, currentFileIndex)

            'verify it and write to disk
            Dim file = New IO.FileInfo(IO.Path.Combine(tempPath, info.FileName))
            ' Stops the whole download if a server file name resolves outside the temp folder,
            ' such as "..\x.dll" or a rooted path, which Path.Combine would return unchanged.
            If Not IsInsideFolder(tempPath, file.FullName) Then Throw New Exception("File transfer error.")
            ' Creates any subfolders named in FileName, and does nothing if they already exist.
            file.Directory.Create()
            IO.File.WriteAllBytes(file.FullName, fileBytes)

            currentFileIndex += 1
            If (Not progress Is Nothing) Then
                progress.Report(currentFileIndex * percentPerFile, $"{currentFileIndex}/{serverFileList.Count}")
            End If
        Next

        ' Sets progress to exactly 1 whatever rounding the per-file sums built up.
        If (Not progress Is Nothing) Then progress.Report(1, $"{currentFileIndex}/{serverFileList.Count}")
        ' Runs only after every file has been written; an exception earlier skips it.
        _VersionService.AddVersion(version, tempPath)
    End Sub

    Private Shared Function IsInsideFolder(basePath As String, fullPath As String) As Boolean
        ' An empty base path means the current directory, and the trailing separator stops
        ' "C:\temp" from matching a sibling such as "C:\temp2\a.dll"; the check ignores case.
        Dim root = IO.Path.GetFullPath(If(String.IsNullOrEmpty(basePath), ".", basePath))
        If Not root.EndsWith(IO.Path.DirectorySeparatorChar.ToString()) AndAlso
           Not root.EndsWith(IO.Path.AltDirectorySeparatorChar.ToString()) Then
            root &= IO.Path.DirectorySeparatorChar
        End If
        Return fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase)
    End Function

    Private Function GetFileBytes(version As String, info As GeoServer.GeoExplorerServerSelector.Types.ixdeMexFileInfo, progress As IProgress(Of ProgressPercent), percentPerFile As Double, fileIndex As Integer) As Byte()
        ' A file with no hash skips the cache: it is always downloaded and never stored.
        If (String.IsNullOrEmpty(info.Hash)) Then
            Return DownloadFileBytes(info, progress, percentPerFile, fileIndex)
        End If

        ' Cache entries are looked up by both the file hash and the version.
        Dim cacheFile = _FileCacheService.GetFile(info.Hash, version)
        If (Not cacheFile Is Nothing) Then
            'It was cached. Just report the file percent and we are done
            If (Not progress Is Nothing) Then progress.Report(fileIndex * percentPerFile + percentPerFile)
            Return cacheFile.Data
        End If

        'was not cached (or invalid), download it
        Dim bytes = DownloadFileBytes(info, progress, percentPerFile, fileIndex)

        'Write it to cache and return
        _FileCacheService.AddFile(info.Hash, info.FileName, version, bytes)
        Return bytes
    End Function

    Private Function DownloadFileBytes(info As GeoServer.GeoExplorerServerSelector.Types.ixdeMexFileInfo, progress As IProgress(Of ProgressPercent), percentPerFile As Double, fileIndex As Integer) As Byte()
        'Segment and download the file
        Dim fileBytes As New List(Of Byte)
        ' Blocks are numbered from 1; a BlockCount of 0 gives an empty array.
        For currentBlock As Int32 = 1 To info.BlockCount
            'download the block
            Dim block = _Proxy.GetFileBlock(info.FileName, currentBlock, BlockSize)
            ' The server must return the block that was asked for; a mismatch ends the whole
            ' download.
            If (block.BlockIndex <> currentBlock) Then Throw New Exception("File transfer error.")

            fileBytes.AddRange(block.BlockData)

            'Report progress
            Dim blockPercent = (currentBlock / info.BlockCount) * percentPerFile
            If (Not progress Is Nothing) Then progress.Report(fileIndex * percentPerFile + blockPercent)
        Next

        Return fileBytes.ToArray
    End Function

    ''' <summary>
    ''' The blocking proxy and version calls run on the thread pool, and the server's required
    ''' version is downloaded first if it is missing; a null or empty version throws, which faults
    ''' the returned task before any path lookup.
    ''' </summary>
    Public Async Function EnsureVersionAndGetExePathAsync(progress As IProgress(Of ProgressPercent)) As Task(Of String) Implements ILiveProjectService.EnsureVersionAndGetExePathAsync
        'We need to find out what version of VMC we need
        Dim version = Await Task.Run(Function()
            'First, get the version the server requires
            Dim ver = _Proxy.GetRequiredClientVersion
            If (String.IsNullOrEmpty(ver)) Then
                Throw New Exception("Could not establish required version")
            End If

            'Determine if we need to download the version
            If Not _VersionService.HasVersion(ver) Then
                DownloadRequiredVersion(ver, progress)
            End If

            Return ver
        End Function)

        'We now have a version that we need to run, so find and return it
        Return Await _VersionService.GetVersionExecutablePathAsync(version)
    End Function
End Class
End Namespace
