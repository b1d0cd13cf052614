' Async storage for dashboards, their tiles and their smart searches. Each kind is exposed as a
' DynamicData observable cache keyed by a Long ID. A caller takes the cache from the matching Get
' method, then saves items by object or deletes them by ID. Every save takes an optional
' suppressUpdate flag, which is False by default.
Imports System.Threading.Tasks
Imports DynamicData

Namespace ixdeMex.Launcher.Services

  Public Interface IDashboardService

    Function GetDashboardsAsync() As Task(Of IObservableCache(Of Dashboard, Long))
    Function SaveDashboardAsync(dashboard As Dashboard, Optional suppressUpdate As Boolean = False) As Task
    Function DeleteDashboardAsync(dashboardID As Long) As Task

    Function GetTilesAsync() As Task(Of IObservableCache(Of DashboardTile, Long))
    Function SaveTileAsync(tile As DashboardTile, Optional suppressUpdate As Boolean = False) As Task
    Function DeleteTileAsync(tileID As Long) As Task

    Function GetSmartSearchesAsync() As Task(Of IObservableCache(Of DashboardSmartSearch, Long))
    Function SaveSmartSearchAsync(smartSearch As DashboardSmartSearch, Optional suppressUpdate As Boolean = False) As Task
    Function DeleteSmartSearchAsync(smartSearchID As Long) As Task

  End Interface

End Namespace
