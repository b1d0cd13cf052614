Imports ixdeMex.Framework.Core
Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Comms
Imports ixdeMex.GeoServer.Launcher.Comms
Imports ixdeMex.GeoServer.GeoExplorerServerSelector.Types
Imports System.Reactive
Imports System.Reactive.Subjects
Imports System.Reactive.Disposables
Imports System.Reactive.Linq
Imports System.Threading
Imports System.IO
Imports System.Threading.Tasks

Namespace ixdeMex.Launcher.Services

    ''' <summary>
    ''' Bridges the launcher UI to a remote launcher proxy: it connects with stored settings, relays
    ''' connection status as an observable, and runs the proxy's blocking queries as thread-pool
    ''' tasks. LaunchAsync asks the proxy which client version is required; when the version service
    ''' lacks it, it downloads the files block by block through a hash-keyed file cache. It then
    ''' starts the client executable with arguments built from the connection settings and the
    ''' current window geometry. A client session saved before the start carries that geometry, and
    ''' the process exit handler uses it to either close the launcher or restore and reshow its
    ''' window. Connect must be called before LaunchAsync, since launching reads the settings
    ''' Connect stores, and disposing releases the running process subscription and then disconnects
    ''' the proxy unless its status is still NotStarted.
    ''' </summary>
    Public Class LiveProjectProxy
        Implements IConnectableLiveProjectProxy

#Region " Private Members "

        ''' <summary>
        ''' Stored by Connect and read by LaunchAsync; it stays Nothing until Connect has run.
        ''' </summary>
        Private _Settings As LiveProjectProxyConnectionSettings

        Private Readonly _Proxy As ILauncherProxy
        Private ReadOnly _VersionService As IVersionService
        Private Readonly _FileCacheService As IFileCacheService
        Private ReadOnly _WindowService As IWindowService
        Private ReadOnly _SessionService As IClientSessionService

        Private ReadOnly _Disposables As New CompositeDisposable
        ''' <summary>
        ''' Holds at most one launched process together with its exit subscription; assigning a new
        ''' value disposes the previous one.
        ''' </summary>
        Private ReadOnly _ProcessSubscription As SerialDisposable

#End Region

#Region " Constructors "

        Public Sub New(proxy As ILauncherProxy,
                       versionService As IVersionService,
                       fileCacheService As IFileCacheService,
                       windowService As IWindowService,
                       sessionService As IClientSessionService)

            If proxy Is Nothing Then Throw New ArgumentNullException(NameOf(proxy))
            If versionService Is Nothing Then Throw New ArgumentNullException(NameOf(versionService))
            If fileCacheService Is Nothing Then Throw New ArgumentNullException(NameOf(fileCacheService))
            If windowService Is Nothing Then Throw New ArgumentNullException(NameOf(windowService))
            If sessionService Is Nothing Then Throw New ArgumentNullException(NameOf(sessionService))

            _Proxy = proxy
            _VersionService = versionService
            _FileCacheService = fileCacheService
            _WindowService = windowService
            _SessionService = sessionService

            ' Registered before the disconnect action, so on Dispose the process subscription and
            ' its Process are released before the proxy is disconnected.
            _ProcessSubscription = New SerialDisposable().DisposeWith(_Disposables)
            Disposable.Create(AddressOf DisconnectIfRequired).DisposeWith(_Disposables)

        End Sub

#End Region

#Region " ILiveProjectProxy "

        Public ReadOnly Property ObserveConnectionStatus() As IObservable(Of LauncherConnectionStatus) Implements ILiveProjectProxy.ObserveConnectionStatus
            Get

                ' Each subscriber gets the current status at once, then every later
                ' ConnectionStatusChanged event through its own handler; disposing the
                ' subscription detaches only that handler.
                Return Observable.Create(Function(obs As IObserver(Of LauncherConnectionStatus))

                                             obs.OnNext(_Proxy.ProxyConnectionStatus)
                                             'forward subsequent connection status changes to the observer
                                             Dim handler As New ILauncherProxy.ConnectionStatusChangedEventHandler(
                                                AddressOf obs.OnNext)

                                             AddHandler _Proxy.ConnectionStatusChanged, handler

                                             'return delegate necessary to implement dispose properly
                                             Return Disposable.Create(Sub() RemoveHandler _Proxy.ConnectionStatusChanged, handler)

                                         End Function _
                                         )

            End Get
        End Property

#End Region

        Public Sub Connect(settings As LiveProjectProxyConnectionSettings) Implements IConnectableLiveProjectProxy.Connect

            If settings Is Nothing Then Throw New ArgumentNullException(NameOf(settings))

            _Settings = settings

            ' The task is not kept or returned, so callers cannot await the connection or see its
            ' exceptions here; progress is visible only through ObserveConnectionStatus.
            Task.Run(Sub() _Proxy.Connect(settings.Host,
                                          settings.ProxyMode,
                                          settings.ProxyHost,
                                          settings.ProxyUsername,
                                          settings.ProxyPassword,
                                          False))
        End Sub

        Private Sub DisconnectIfRequired()

            Try

                ' Disconnect is skipped when the proxy was never started, and any exception is
                ' swallowed so disposing the proxy wrapper never throws from here.
                If _Proxy.ProxyConnectionStatus <> LauncherConnectionStatus.NotStarted Then
                    _Proxy.Disconnect()
                End If

            Catch ex As Exception

            End Try

        End Sub

        Public Function GetServerInfoAsync(username As String, passwordHash As String, projectID As Long) As Task(Of LauncherServerInfoDTO) _
            Implements ILiveProjectProxy.GetServerInfoAsync

            ' The blocking proxy call runs on the thread pool; its exceptions surface when the
            ' returned task is awaited.
            Return Task.Run(Function() _
                            _Proxy.GetServerInfo(username, passwordHash, projectID))

        End Function

        Public Function TestLoginAsync(username As String, passwordHash As String) As Task Implements ILiveProjectProxy.TestLoginAsync

            Return Task.Run(Sub() _Proxy.TestLogin(username, passwordHash))

        End Function

        Private Sub DownloadRequiredVersion(version As String,
                                            progress As IProgress(Of ProgressPercent))

            'announce initial download progress
            progress?.Report(0.0)
            'download the required version of the client to local storage.

            'get the download location for the new version (temp directory, look for new version to start in unzip)
            Dim plearningPath = _VersionService.GetTempPath

            'get a list of the raw (not AES) file names and block counts
            Dim allRemoteFiles As List(Of ixdeMexFileInfo) = _Proxy.GetFileList(BlockSize)

            'get the total download size
            Dim blocksToDownload = allRemoteFiles.Select(Function(x) x.BlockCount).Sum()

            'announce initial download progress
            progress?.Report(0, $"0/{allRemoteFiles.Count}")

            ' Despite its name this counts completed files, not blocks: it rises by one per file
            ' and is also passed as the file index for progress.
            Dim blocksDownloaded = 0

            ' Each file owns an equal share of the 0 to 1 progress range; with 4 files each share
            ' is 0.25.
            Dim prog = 1.0 / allRemoteFiles.Count

            For Each fi In allRemoteFiles

                ' Files are handled one at a time in list order, each fully held in memory before
                ' being written.
                Dim filedata As Byte() = GetFileBytes(version, fi, progress, prog, blocksDownloaded)

                ' The remote file name is resolved under the temp path, and any name that would
                ' land outside it throws before anything is written.
                Dim targetFile As New FileInfo(ResolveTargetPath(plearningPath, fi.FileName))

                targetFile.Directory.Create()

                File.WriteAllBytes(targetFile.FullName, filedata)
                ' With 4 files, finishing the second gives 2 * 0.25 = 0.5 and the label "2/4".
                blocksDownloaded += 1
                'progress on completion
                progress?.Report(blocksDownloaded * prog, $"{blocksDownloaded}/{allRemoteFiles.Count}")

            Next
            'complete progress indication (just required for the last block to show 1.0)
            progress?.Report(1.0, $"{blocksDownloaded}/{allRemoteFiles.Count}")

            'tell the version service to copy the location to appdata
            _VersionService.AddVersion(version, plearningPath)

        End Sub

        Private Shared Function ResolveTargetPath(basePath As String, fileName As String) As String

            ' An empty or null base path falls back to the current directory; GetFullPath
            ' normalises it so the prefix test below compares like with like.
            Dim root = System.IO.Path.GetFullPath(If(String.IsNullOrEmpty(basePath), System.IO.Directory.GetCurrentDirectory(), basePath))

            ' The trailing separator keeps a sibling folder such as "C:\tempX" from passing the
            ' prefix test for root "C:\temp".
            If Not root.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) AndAlso
               Not root.EndsWith(System.IO.Path.AltDirectorySeparatorChar.ToString()) Then
                root &= System.IO.Path.DirectorySeparatorChar
            End If

            Dim fullPath = System.IO.Path.GetFullPath(System.IO.Path.Combine(root, fileName))

            ' A name with ".." segments, or a rooted name that Path.Combine returns unchanged,
            ' resolves outside root and is rejected.
            If Not fullPath.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
                Throw New Exception("File transfer error.")
            End If

            Return fullPath

        End Function

        Private Function GetFileBytes(version As String, info As ixdeMexFileInfo, progress As IProgress(Of ProgressPercent), percentPerFile As Double, fileIndex As Integer) _
            As Byte()

            Dim result As Byte()

            ' Files without a hash bypass the cache entirely and are always downloaded.
            If String.IsNullOrEmpty(info.Hash) Then
                result = DownloadFileBytes(info, progress, percentPerFile, fileIndex)
            Else

                ' The cache is keyed by both hash and version, so the same content cached under
                ' another version is not reused.
                Dim cacheFile = _FileCacheService.GetFile(info.Hash, version)

                If cacheFile IsNot Nothing Then
                    ' A cache hit jumps progress straight to the end of this file's share: index 1
                    ' with share 0.25 reports 0.5.
                    progress?.Report((fileIndex * percentPerFile) + percentPerFile)
                    result = cacheFile.Data
                Else
                    Dim data = DownloadFileBytes(info, progress, percentPerFile, fileIndex)
                    _FileCacheService.AddFile(info.Hash, info.FileName, version, data)
                    result = data
                End If
            End If

            Return result

        End Function

        Private Function DownloadFileBytes(info As ixdeMexFileInfo, progress As IProgress(Of ProgressPercent), percentPerFile As Double, fileIndex As Integer) As Byte()

            Dim result As New List(Of Byte)

            ' Blocks are numbered from 1, and BlockSize matches the size given to GetFileList so
            ' the counts line up; a file with BlockCount 0 yields an empty array.
            For i = 1 To info.BlockCount

                Dim block As ixdeMexFileBlock = _Proxy.GetFileBlock(info.FileName, i, BlockSize)

                'validate
                If block.BlockIndex <> i Then
                    ' A block returned out of sequence aborts the whole download rather than
                    ' producing a corrupted file.
                    Throw New Exception("File transfer error.")
                End If

                result.AddRange(block.BlockData)

                ' Within a file, progress advances by block: file index 1 of share 0.25 with 2
                ' blocks reports 0.375 after the first block and 0.5 after the second.
                Dim progstat As Double = ((CType(i, Double)) / (CType(info.BlockCount, Double))) * percentPerFile

                progress?.Report((fileIndex * percentPerFile) + progstat)

            Next

            Return result.ToArray

        End Function

        Public Function GetSmartSearchSummariesAsync(projectID As Long) As Task(Of List(Of LauncherSmartSearchSummaryDTO)) _
            Implements ILiveProjectProxy.GetSmartSearchSummariesAsync

            Dim request As New GetLauncherSmartSearchSummariesRequest(projectID)

            ' The request is built on the caller's thread; the cast to IRequestResponseClient
            ' happens inside the task, so a proxy lacking that interface faults the task instead
            ' of throwing here.
            Return Task.Run(Function() _
                            CType(_Proxy, IRequestResponseClient).GetResponse(Of
                            GetLauncherSmartSearchSummariesResponse)(request).Summaries)

        End Function

        Public Function GetSmartSearchResultsCountAsync(id As Long, resultsTypeName As String) As Task(Of Integer) _
            Implements ILiveProjectProxy.GetSmartSearchResultsCountAsync


            Dim request = New GetLauncherSmartSearchResultsCountRequest(id, resultsTypeName)

            Return Task.Run(Function() CType(_Proxy, IRequestResponseClient) _
                            .GetResponse(Of GetLauncherSmartSearchResultsCountResponse)(request).Count)

        End Function

        Public Async Function LaunchAsync(downloadProgress As IProgress(Of ProgressPercent)) _
            As Task _
            Implements ILiveProjectProxy.LaunchAsync

            ' Fetching and checking the version, plus any download, run on the thread pool; an
            ' empty version reply aborts the launch before anything is downloaded or started.
            Dim requiredVersion As String = Await Task.Run(Function()

                                                               Dim result = _Proxy.GetRequiredClientVersion()

                                                               If String.IsNullOrEmpty(result) Then
                                                                   Throw New Exception("Could not establish required version")
                                                               End If

                                                               If Not _VersionService.HasVersion(result) Then
                                                                   DownloadRequiredVersion(result, downloadProgress)
                                                               End If

                                                               Return result

                                                           End Function)

            ' The executable path is only looked up after the download, so a newly added version
            ' is already registered with the version service.
            Dim exePath = Await _VersionService.GetVersionExecutablePathAsync(requiredVersion)

            Dim args As New ClientArguments With
                 {
                 .Username = _Settings.Username,
                 .PasswordHash = _Settings.PasswordHash,
                 .Host = _Settings.Host,
                 .ProxyMode = _Settings.ProxyMode,
                 .ProxyHost = _Settings.ProxyHost,
                 .ProxyUsername = _Settings.ProxyUsername,
                 .ProxyPassword = _Settings.ProxyPassword,
                 .ProxyProjectGUID = _Settings.ProxyProjectGUID,
                 .ProjectID = _Settings.ProjectID,
                 .WindowState = _WindowService.State,
                 .WindowLeft = _WindowService.Left,
                 .WindowTop = _WindowService.Top,
                 .WindowWidth = _WindowService.Width,
                 .WindowHeight = _WindowService.Height
                 }

            ' The session snapshots the launcher window geometry so RestoreApp can put the window
            ' back after the client exits; CInt narrows the project ID, and a value beyond Integer
            ' range raises OverflowException.
            Dim session As New ClientSession() With
                {
                .Created = DateTime.Now,
                .Updated = DateTime.Now,
                .Username = _Settings.Username,
                .PasswordHash = _Settings.PasswordHash,
                .Host = _Settings.Host,
                .ProxyMode = _Settings.ProxyMode,
                .ProxyHost = _Settings.ProxyHost,
                .ProxyUsername = _Settings.ProxyUsername,
                .ProxyPassword = _Settings.ProxyPassword,
                .ProxyProjectGUID = _Settings.ProxyProjectGUID,
                .Version = requiredVersion,
                .ProjectID = CInt(_Settings.ProjectID),
                .WindowState = _WindowService.State,
                .WindowLeft = _WindowService.Left,
                .WindowTop = _WindowService.Top,
                .WindowWidth = _WindowService.Width,
                .WindowHeight = _WindowService.Height
                }

            ' Saved before the process starts, so the exit handler can look it up by session.ID
            ' afterwards.
            Await _SessionService.SaveAsync(session)

            Dim proc As New Process

            proc.StartInfo.FileName = exePath
            proc.StartInfo.Arguments = args.ToString()

            ' Without this the Process never raises Exited and the exit handling below would never
            ' run.
            proc.EnableRaisingEvents = True

            ' The subscription is attached before Start so an early exit is not missed; ObserveOn
            ' needs a non-null SynchronizationContext.Current, so LaunchAsync must run on a thread
            ' that has one, typically the UI thread.
            _ProcessSubscription.Disposable = New CompositeDisposable(proc,
            Observable.FromEventPattern(Of EventHandler, EventArgs)(Sub(h) AddHandler proc.Exited, h, Sub(h) RemoveHandler proc.Exited, h) _
                       .Take(1) _
                       .ObserveOn(SynchronizationContext.Current) _
                       .Subscribe(Async Sub(x)
                                      Dim exitCode = proc.ExitCode
                                      proc.Dispose()
                                      Await HandleExplorerExitAsync(exitCode, session.ID)
                                  End Sub))

            ' If Start throws, the exception propagates and the window is never hidden, while the
            ' saved session remains.
            proc.Start()

            ' Hiding waits 1500 ms after the start rather than for any signal from the client.
            Await Task.Delay(1500)
            'hide the window if launch was successful
            _WindowService.Hide()

        End Function

        Protected Async Function HandleExplorerExitAsync(exitCode As Integer, sessionID As Long) As Task

            Dim session As ClientSession = Nothing

            ' A failed lookup is swallowed, leaving session Nothing; the window is then shown
            ' without restoring geometry and nothing is deleted.
            Try
                session = Await _SessionService.GetAsync(sessionID)
            Catch
            End Try


            ' Exit code 0 closes the launcher; every other code, including 1 and 2, restores and
            ' reshows it.
            Select Case exitCode

                Case 0
                    _WindowService.Close()

                Case 1
                    RestoreApp(session)

                Case 2
                    RestoreApp(session)

                Case Else
                    RestoreApp(session)

            End Select

            ' The session record is removed once handled, so a stale session does not outlive the
            ' client run.
            If session IsNot Nothing Then
                Await _SessionService.DeleteAsync(session)
            End If

        End Function

        ''' <summary>
        ''' Position and size are applied before State, so the saved bounds are set ahead of
        ''' switching the window state.
        ''' </summary>
        Protected Sub RestoreApp(session As ClientSession)

            If session IsNot Nothing Then
                With _WindowService
                    .Left = session.WindowLeft
                    .Top = session.WindowTop
                    .Width = session.WindowWidth
                    .Height = session.WindowHeight
                    .State = session.WindowState
                End With
            End If

            _WindowService.Show()

        End Sub

        ''' <summary>
        ''' Disposing the composite disposes the current process subscription and its Process, then
        ''' runs DisconnectIfRequired.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose

            _Disposables.Dispose()

        End Sub

#Region " Module Scoped Declarations "

        ''' <summary>
        ''' Passed to both GetFileList and GetFileBlock, so the block counts in the file list match
        ''' the blocks requested.
        ''' </summary>
        Private Shared ReadOnly BlockSize As Integer = 64000

#End Region

    End Class

End Namespace
