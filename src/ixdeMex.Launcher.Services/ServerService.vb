Imports System.Reactive.Linq
Imports DynamicData
Imports NHibernate.Linq
Imports ixdeMex.GeoServer.Launcher.Comms
Imports ixdeMex.Framework.Comms

Namespace ixdeMex.Launcher.Services
Public Class ServerService
    Implements IServerService

    ''' <summary>
    ''' Filled on the first GetServersAsync call with the servers of every application and kept for
    ''' the life of the service. It is keyed by server ID.
    ''' </summary>
    Private _Servers As SourceCache(Of Server, Long)
    Private ReadOnly _SessionFactory As ILegacySettingsSessionFactory

    Public Sub New(sessionFactory As ILegacySettingsSessionFactory)
        If sessionFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(sessionFactory))
        End If
        _SessionFactory = sessionFactory
    End Sub

    Public Async Function GetServerAsync(id As Long) As Task(Of Server) Implements IServerService.GetServerAsync
        Using session = _SessionFactory.Create
            Return Await session.GetAsync(Of Server)(id)
        End Using
    End Function

    Public Async Function GetServersAsync(source As ApplicationSource) As Task(Of IObservableCache(Of Server, Long)) Implements IServerService.GetServersAsync
        If _Servers Is Nothing Then
            ' Keyed by ID, so AddOrUpdate replaces a server already held instead of adding a
            ' second copy.
            _Servers = New SourceCache(Of Server, Long)(Function(x) x.ID)
            Try
                Using session = _SessionFactory.Create
                    Dim serversToCache = Await session.Query(Of Server)().ToListAsync
                    _Servers.AddOrUpdate(serversToCache)
                End Using
            Catch
                _Servers = Nothing
                Throw
            End Try
        End If
        ' Callers get a read-only view of their application's servers; only this service adds or
        ' removes entries.
        Return _Servers.Connect().Filter(Function(x) x.Application = source).AsObservableCache
    End Function

    Public Async Function SaveServerAsync(server As Server) As Task Implements IServerService.SaveServerAsync
        Using session = _SessionFactory.Create
            Using trans = session.BeginTransaction()
                ' An edited server keeps its ID, so its row is updated; a new one (ID 0) is inserted.
                Await session.SaveOrUpdateAsync(server)
                Await trans.CommitAsync
            End Using
            Await session.FlushAsync
        End Using
        ' The list watching the cache gets an Add for a new server and an Update for an edited one.
        ' A server saved from its own cached instance (a rename) is already current there.
        If _Servers IsNot Nothing AndAlso GetCachedServer(server.ID) IsNot server Then _Servers.AddOrUpdate(server)
    End Function

    ''' <summary>
    ''' The cached instance of a server, or Nothing when the cache is not loaded or lacks it.
    ''' </summary>
    Private Function GetCachedServer(id As Long) As Server
        If _Servers Is Nothing Then Return Nothing
        Dim item = _Servers.Lookup(id)
        Return If(item.HasValue, item.Value, Nothing)
    End Function

    Public Async Function DeleteServerAsync(id As Long) As Task Implements IServerService.DeleteServerAsync
        Using session = _SessionFactory.Create
            Dim server = Await session.GetAsync(Of Server)(id)
            Await session.DeleteAsync(server)
            Await session.FlushAsync
            ' Null-conditional because the cache exists only after GetServersAsync has run.
            ' Removal comes after the flush, so the cache follows the database.
            _Servers?.RemoveKey(id)
        End Using
    End Function

    Public Async Function SetDefaultAsync(id As Long) As Task Implements IServerService.SetDefaultAsync
        Using session = _SessionFactory.Create
            Dim newDefault = Await session.GetAsync(Of Server)(id)
            Using trans = session.BeginTransaction

                ' Every other default of the same application is cleared.
                Dim oldDefaults = Await session.Query(Of Server)().Where(Function(x) x.Default AndAlso x.ID <> id AndAlso x.Application = newDefault.Application).ToListAsync

                For Each oldDefault In oldDefaults
                    oldDefault.Default = False
                    Await session.SaveAsync(oldDefault)
                Next
                newDefault.Default = True

                Await session.SaveAsync(newDefault)

                Await trans.CommitAsync

                ' The cached servers follow, so a later save of one of them (a rename) keeps the flags.
                For Each changed In oldDefaults.Append(newDefault)
                    Dim cachedServer = GetCachedServer(changed.ID)
                    If cachedServer IsNot Nothing Then cachedServer.Default = changed.Default
                Next
            End Using
            Await session.FlushAsync()
        End Using
    End Function
End Class
End Namespace
