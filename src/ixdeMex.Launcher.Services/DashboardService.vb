' Keeps three lazily loaded in-memory caches of dashboards, dashboard tiles and smart searches,
' each keyed by its entity's Long ID and filled from an NHibernate settings database on first
' request. Every read, save and delete opens its own short-lived session from the injected
' factory. Writes commit in a transaction before the matching cache is touched, so subscribers
' only see changes that reached the database. A cache stays Nothing until its Get method runs, and
' save and delete calls made before then skip the cache. Deleting a dashboard also reconciles the
' tile and smart-search caches against the database.
Imports System.Linq
Imports DynamicData
Imports NHibernate
Imports NHibernate.Linq

Namespace ixdeMex.Launcher.Services
Public Class DashboardService
Implements IDisposable,
           IDashboardService

    ''' <summary>
    ''' Nothing until GetDashboardsAsync succeeds; saves and deletes reach the cache through the
    ''' null-conditional operator, so before then they leave it alone.
    ''' </summary>
    Private _Dashboards As SourceCache(Of Dashboard, Long)
    Private _Tiles As SourceCache(Of DashboardTile, Long)
    Private _SmartSearches As SourceCache(Of DashboardSmartSearch, Long)
    ''' <summary>
    ''' Supplies a fresh ISession for each operation; no session is kept between calls.
    ''' </summary>
    Private ReadOnly _SessionFactory As ISettingsSessionFactory

    public sub new(sessionFactory as ISettingsSessionFactory)
        if sessionFactory is nothing then throw new ArgumentNullException(NameOf(sessionFactory))
        _SessionFactory = sessionFactory
    end sub


    Public Sub Dispose() Implements IDisposable.Dispose
        ' Any of the caches may never have been created, hence the null checks.
        _Dashboards?.Dispose()
        _Tiles?.Dispose()
        _SmartSearches?.Dispose()
    end sub

    Async Function GetDashboardsAsync() As Task(Of IObservableCache(Of Dashboard, Long)) Implements IDashboardService.GetDashboardsAsync
        If Me._Dashboards Is Nothing Then
            ' The cache is assigned before the load, and on failure it is reset to Nothing so the
            ' next call retries instead of returning an empty cache.
            Me._Dashboards = New SourceCache(Of Dashboard, Long)(Function(x) x.ID)
            Try
                Dim theItems = Await GetItemsAsync(Of Dashboard)()
                Me._Dashboards.AddOrUpdate(theItems)
            Catch
                Me._Dashboards = Nothing
                Throw
            End Try
        End If
        Return _Dashboards
    End Function

    ''' <summary>
    ''' With suppressUpdate True the entity is persisted but the cache is not updated, leaving the
    ''' caller to refresh it.
    ''' </summary>
    Async Function SaveDashboardAsync(dashboard As Dashboard, Optional suppressUpdate as Boolean = false) As Task Implements IDashboardService.SaveDashboardAsync
        Await SaveAsync(dashboard)
        If Not suppressUpdate Then Me._Dashboards?.AddOrUpdate(dashboard)
    End Function

    Async Function DeleteDashboardAsync(dashboardID As Long) As Task Implements IDashboardService.DeleteDashboardAsync
        Using theSession As ISession = _SessionFactory.Create, theTransaction = theSession.BeginTransaction
            ' Loaded in the same session so the delete works on a persistent instance inside the
            ' transaction.
            Dim theDashboard As Dashboard = Await theSession.GetAsync(Of Dashboard)(dashboardID)
            Await theSession.DeleteAsync(theDashboard)
            Await theTransaction.CommitAsync
            ' Runs only after the commit, so a delete that throws leaves the cache unchanged.
            Me._Dashboards?.Remove(theDashboard)
        End Using
        ' Tiles and smart searches deleted together with the dashboard leave their caches too.
        If Me._Tiles IsNot Nothing Then
            ' Reloads every tile ID and drops cache keys that no longer exist; for example, cached
            ' keys 1, 2 and 3 against database IDs 1 and 3 remove key 2.
            Dim theTileIDs = (Await GetItemsAsync(Of DashboardTile)()).Select(Function(x) x.ID).ToList()
            ' Only missing keys are removed; surviving entries keep their cached objects and are
            ' not replaced by the reloaded ones.
            Me._Tiles.Remove(Me._Tiles.Keys.Where(Function(k) Not theTileIDs.Contains(k)).ToList())
        End If
        If Me._SmartSearches IsNot Nothing Then
            ' Same reconciliation as for tiles, applied to smart searches.
            Dim theSearchIDs = (Await GetItemsAsync(Of DashboardSmartSearch)()).Select(Function(x) x.ID).ToList()
            Me._SmartSearches.Remove(Me._SmartSearches.Keys.Where(Function(k) Not theSearchIDs.Contains(k)).ToList())
        End If
    End Function


    Async Function GetTilesAsync() As Task(Of IObservableCache(Of DashboardTile, Long)) Implements IDashboardService.GetTilesAsync
        If Me._Tiles Is Nothing Then
            ' Same create-then-load pattern as the dashboard cache, with the same reset on
            ' failure.
            Me._Tiles = New SourceCache(Of DashboardTile, Long)(Function(x) x.ID)
            Try
                Dim theItems = Await GetItemsAsync(Of DashboardTile)()
                Me._Tiles.AddOrUpdate(theItems)
            Catch
                Me._Tiles = Nothing
                Throw
            End Try
        End If
        Return _Tiles
    End Function

    Async Function SaveTileAsync(tile As DashboardTile, optional suppressUpdate as Boolean = false) As Task Implements IDashboardService.SaveTileAsync
        Await SaveAsync(tile)
        If Not suppressUpdate then Me._Tiles?.AddOrUpdate(tile)
    End Function

    Async Function DeleteTileAsync(tileID As Long) As Task Implements IDashboardService.DeleteTileAsync
        Using session As ISession = _SessionFactory.Create, theTransaction As ITransaction = session.BeginTransaction
            Dim theTile As DashboardTile = Await session.GetAsync(Of DashboardTile)(tileID)
            Await session.DeleteAsync(theTile)
            Await theTransaction.CommitAsync
            Me._Tiles?.Remove(theTile)
        End Using
    End Function

    
    Async Function GetSmartSearchesAsync() As Task(Of IObservableCache(Of DashboardSmartSearch, Long)) Implements IDashboardService.GetSmartSearchesAsync
        If Me._SmartSearches Is Nothing Then
            ' Same create-then-load pattern, with the same reset on failure.
            Me._SmartSearches = New SourceCache(Of DashboardSmartSearch, Long)(Function(x) x.ID)
            Try
                Using theSession As ISession = _SessionFactory.Create
                    ' Loads all smart searches in one query within its own session, as
                    ' GetItemsAsync does for the other two types.
                    Dim theItems As List(Of DashboardSmartSearch) = Await theSession.Query(Of DashboardSmartSearch).ToListAsync()
                    Me._SmartSearches.AddOrUpdate(theItems)
                End Using
            Catch
                Me._SmartSearches = Nothing
                Throw
            End Try
        End If
        Return _SmartSearches
    End Function

    Async Function SaveSmartSearchAsync(smartSearch As DashboardSmartSearch, Optional suppressUpdate as Boolean = false) As Task Implements IDashboardService.SaveSmartSearchAsync
        Await SaveAsync(smartSearch)
        If Not suppressUpdate Then Me._SmartSearches?.AddOrUpdate(smartSearch)
    End Function

    Async Function DeleteSmartSearchAsync(smartSearchID As Long) As Task Implements IDashboardService.DeleteSmartSearchAsync
        Using theSession As ISession = _SessionFactory.Create, theTransaction As ITransaction = theSession.BeginTransaction
            Dim theSmartSearch As DashboardSmartSearch = Await theSession.GetAsync(Of DashboardSmartSearch)(smartSearchID)
            Await theSession.DeleteAsync(theSmartSearch)
            Await theTransaction.CommitAsync
            Me._SmartSearches?.Remove(theSmartSearch)
        End Using
    End Function

    ''' <summary>
    ''' Opens a session just for this query, and the list is fully read before the session is
    ''' disposed.
    ''' </summary>
    Private Async Function GetItemsAsync(Of TEntity)() As Task(Of List(Of TEntity))
        Using theSession As ISession = _SessionFactory.Create
            Return Await theSession.Query(Of TEntity).ToListAsync()
        End Using
    end function

    ''' <summary>
    ''' Shared by all three save methods, it rejects Nothing before any session opens.
    ''' SaveOrUpdateAsync lets NHibernate choose insert or update from the entity's identifier, and
    ''' the commit completes before callers update a cache.
    ''' </summary>
    Private async Function SaveAsync(ByVal entity As Object) As Task
        if entity is nothing then throw new ArgumentNullException(nameOf(entity))

        Using theSession As ISession = _SessionFactory.Create, theTransaction As ITransaction = theSession.BeginTransaction
            Await theSession.SaveOrUpdateAsync(entity)
            Await theTransaction.CommitAsync()
        End Using
    End Function

End Class
End Namespace
