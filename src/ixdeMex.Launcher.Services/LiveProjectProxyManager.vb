' Hands out one live-project proxy per project ID, creating it through the supplied factory on
' first request and connecting it with the host and proxy details of the matching project. Project
' details come from a cache that the projects service supplies on the first lookup and that is
' kept for later ones. Removing a project from that cache disposes and forgets its proxy.
' Disposing the manager ends the cache subscription and disposes every proxy still held.
Imports System.Threading.Tasks
Imports DynamicData
Imports System.Reactive.Linq
Imports System.Reactive.Disposables
Imports System.Reactive
Imports System.Reactive.Subjects
Imports ixdeMex.GeoServer.Launcher.Comms

Namespace ixdeMex.Launcher.Services
Public Class LiveProjectProxyManager
    Implements ILiveProjectProxyManager, IDisposable

#Region "Ctor"
    Public Sub New(projectService As IProjectsService, projectsServiceFactory As Func(Of IConnectableLiveProjectProxy))
        If projectService Is Nothing Then Throw New ArgumentNullException(NameOf(projectService))
        If projectsServiceFactory Is Nothing Then Throw New ArgumentNullException(NameOf(projectsServiceFactory))

        _ProjectService = projectService
        _ProjectsServiceFactory = projectsServiceFactory

        ' Registered in the same composite as the cache subscription, so Dispose also disposes
        ' every proxy still in the dictionary.
        Disposable.Create(
            Sub()
                _LiveProjects.Values.ForEach(Sub(x) x.Dispose())
            End Sub).DisposeWith(_Subscriptions)
    End Sub
#End Region

#Region "Private Members"
    Private _ProjectsSource As IObservableCache(Of Project, Long)
    Private ReadOnly _ProjectService As IProjectsService
    Private ReadOnly _ProjectsServiceFactory As Func(Of IConnectableLiveProjectProxy)
    Private ReadOnly _LiveProjects As New Dictionary(Of Long, IConnectableLiveProjectProxy)
    Private ReadOnly _Subscriptions As New CompositeDisposable()

    Private Sub RemoveLiveProject(projectID As Long)
        Dim existingService As IConnectableLiveProjectProxy = Nothing

        If _LiveProjects.TryGetValue(projectID, existingService) Then
            existingService.Dispose()
            _LiveProjects.Remove(projectID)
        End If
    End Sub
#End Region

#Region "Public Methods"
    Public Sub Dispose() Implements IDisposable.Dispose
        _Subscriptions.Dispose()
    End Sub
#End Region

#Region "Public Async Methods"
    Public Async Function GetLiveProjectAsync(projectID As Long) As Task(Of ILiveProjectProxy) Implements ILiveProjectProxyManager.GetLiveProjectAsync
        Dim liveProject As IConnectableLiveProjectProxy = Nothing

        If Not _LiveProjects.TryGetValue(projectID, liveProject) Then
            liveProject = _ProjectsServiceFactory.Invoke
            ' Stored before the await, so a call for the same ID made while the project is loading
            ' gets this proxy back, possibly before Connect runs.
            _LiveProjects.Item(projectID) = liveProject

            Dim p As Project
            Try
                p = Await GetProjectAsync(projectID)
            Catch
                Dim current As IConnectableLiveProjectProxy = Nothing
                ' Only the entry this call created is removed and disposed, leaving alone one that
                ' was already removed or replaced.
                If _LiveProjects.TryGetValue(projectID, current) AndAlso current Is liveProject Then
                    _LiveProjects.Remove(projectID)
                    liveProject.Dispose()
                End If
                Throw
            End Try

            liveProject.Connect(New LiveProjectProxyConnectionSettings(
                                        p.Host,
                                        p.Username,
                                        p.PasswordHash,
                                        p.ProxyMode,
                                        p.ProxyHost,
                                        p.ProxyUsername,
                                        p.ProxyPassword,
                                        p.ProxyProjectGUID,
                                        p.ProjectID))
        End If

        Return liveProject
    End Function

    Private Async Function GetProjectAsync(projectID As Long) As Task(Of Project)
        Dim oCache = _ProjectsSource

        If oCache Is Nothing Then
            Dim projects = Await _ProjectService.GetProjectsAsync()
            oCache = projects
            _ProjectsSource = projects

            ' Each project removed from the cache triggers RemoveLiveProject with its ID.
            projects.Connect().OnItemRemoved(Sub(x) RemoveLiveProject(x.ID)).Subscribe().DisposeWith(_Subscriptions)
        End If

        ' Single throws when no project or more than one has this ID; for an absent ID 7,
        ' GetLiveProjectAsync then drops and disposes the new proxy and rethrows.
        Return oCache.Items.Where(Function(x) x.ID = projectID).Single
    End Function
#End Region

End Class
End Namespace
