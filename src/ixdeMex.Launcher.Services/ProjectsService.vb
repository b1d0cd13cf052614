' Keeps projects and project folders in an NHibernate-backed settings store and mirrors each set
' in a DynamicData cache keyed by ID. A cache is created and filled from the database on the first
' call to its getter, then returned as an observable cache to subscribers. Saves and deletes
' commit a transaction first and update a cache only afterwards, and only if that cache has
' already been loaded. Deleting a folder touches both sets, because its projects are removed or
' detached in the store and in the project cache.
Imports System.Runtime.CompilerServices
Imports System.Threading
Imports ixdeMex.Launcher.Services.Core
Imports DynamicData
Imports NHibernate
Imports NHibernate.Linq

Namespace ixdeMex.Launcher.Services
Public Class ProjectsService
    Implements IDisposable, IProjectsService

    ''' <summary>
    ''' Both caches stay Nothing until their getter first runs, and return to Nothing if that first
    ''' load throws.
    ''' </summary>
    Private _Projects As SourceCache(Of Project, Long)
    Private _Folders As SourceCache(Of ProjectFolder, Long)

    Private ReadOnly _SessionFactory As ISettingsSessionFactory

    Public Sub New(ByVal sessionFactory As ISettingsSessionFactory)

        If sessionFactory Is Nothing Then Throw New ArgumentNullException(NameOf(sessionFactory))

        _SessionFactory = sessionFactory

    End Sub

    ''' <summary>
    ''' Null-conditional calls skip any cache that was never loaded.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        _Projects?.Dispose()
        _Folders?.Dispose()

    End Sub

#Region "Folders"

    Public Async Function GetFoldersAsync() As Task(Of IObservableCache(Of ProjectFolder, Long)) Implements IProjectsService.GetFoldersAsync

        ' The first call queries every folder in a short-lived session, and later calls return the
        ' same cache without touching the database.
        If _Folders Is Nothing Then

            _Folders = New SourceCache(Of ProjectFolder, Long)(Function(x) x.ID)

            Try

                Using Session = _SessionFactory.Create()

                    Dim Folders = Await Session.Query(Of ProjectFolder).ToListAsync()

                    _Folders.AddOrUpdate(Folders)

                End Using

            Catch

                ' Resetting to Nothing lets the next call retry the load instead of returning a
                ' partly filled cache.
                _Folders = Nothing
                Throw

            End Try

        End If

        Return _Folders

    End Function

    ''' <summary>
    ''' SaveOrUpdate inserts a new folder or updates a stored one. The cache changes only after the
    ''' commit succeeds, so a failed save leaves it as it was. Passing True for suppressUpdate
    ''' leaves the cache unchanged even on success.
    ''' </summary>
    Public Async Function SaveFolderAsync(ByVal folder As ProjectFolder, Optional ByVal suppressUpdate As Boolean = False) As Task Implements IProjectsService.SaveFolderAsync

        If folder Is Nothing Then Throw New ArgumentNullException(NameOf(folder))

        Using Session = _SessionFactory.Create()

            Using Transaction = Session.BeginTransaction()

                Await Session.SaveOrUpdateAsync(folder)

                Await Transaction.CommitAsync()

            End Using

        End Using

        If Not suppressUpdate AndAlso _Folders IsNot Nothing Then

            _Folders.AddOrUpdate(folder)

        End If

    End Function

    Public Async Function DeleteFolderAsync(ByVal folder As ProjectFolder, ByVal deleteProjects As Boolean) As Task Implements IProjectsService.DeleteFolderAsync

        If folder Is Nothing Then Throw New ArgumentNullException(NameOf(Project))

        Dim FolderID = folder.ID

        Using Session = _SessionFactory.Create()

            Using Transaction = Session.BeginTransaction()

                ' The bulk delete or update runs in the same transaction as the folder delete, so
                ' the folder's projects are handled before its row goes. For example, with
                ' deleteProjects False, projects in folder 5 keep their rows but get a null
                ' folder.
                If deleteProjects Then

                    Await (From x In Session.Query(Of Project)() Where x.Folder.ID = folder.ID).DeleteAsync(CancellationToken.None)

                Else

                    Await (From x In Session.Query(Of Project)() Where x.Folder.ID = folder.ID).UpdateAsync(Function(x) New Project With {.Folder = Nothing}, CancellationToken.None)

                End If

                Await Session.DeleteAsync(folder)

                Await Transaction.CommitAsync()

            End Using

        End Using

        ' Cached projects are matched on the ID captured before the session work. They are either
        ' removed, or given a null folder and re-added so subscribers see the change.
        If _Projects IsNot Nothing Then

            Dim LocalProjects = (From x In _Projects.Items Where x.Folder IsNot Nothing AndAlso x.Folder.ID = FolderID).ToList()

            If deleteProjects Then

                _Projects.Remove(LocalProjects)

            Else

                LocalProjects.ForEach(Sub(x) x.Folder = Nothing)

                _Projects.AddOrUpdate(LocalProjects)

            End If

        End If

        _Folders?.Remove(folder)

    End Function

#End Region

#Region "Projects"

    Public Async Function GetProjectsAsync() As Task(Of IObservableCache(Of Project, Long)) Implements IProjectsService.GetProjectsAsync

        If _Projects Is Nothing Then

            _Projects = New SourceCache(Of Project, Long)(Function(x) x.ID)

            Try

                Using Session = _SessionFactory.Create()

                    Dim Projects = Await Session.Query(Of Project).ToListAsync()

                    _Projects.AddOrUpdate(Projects)

                End Using

            Catch

                _Projects = Nothing
                Throw

            End Try

        End If

        Return _Projects

    End Function

    Public Async Function SaveProjectAsync(ByVal project As Project) As Task Implements IProjectsService.SaveProjectAsync

        If project Is Nothing Then Throw New ArgumentNullException(NameOf(project))

        Using Session = _SessionFactory.Create()

            Using Transaction = Session.BeginTransaction()

                Await Session.SaveOrUpdateAsync(project)

                Await Transaction.CommitAsync()

            End Using

        End Using

        ' Only the project cache is updated here, and only after the commit succeeds.
        _Projects?.AddOrUpdate(project)

    End Function

    Public Async Function DeleteProjectAsync(ByVal project As Project) As Task Implements IProjectsService.DeleteProjectAsync

        If project Is Nothing Then Throw New ArgumentNullException(NameOf(project))

        Using Session = _SessionFactory.Create()

            Using Transaction = Session.BeginTransaction()

                Await Session.DeleteAsync(project)

                Await Transaction.CommitAsync()

            End Using

        End Using

        ' Removal from the cache follows the committed delete, so a failed delete leaves the
        ' cached project in place.
        _Projects?.Remove(project)

    End Function

#End Region

End Class
End Namespace
