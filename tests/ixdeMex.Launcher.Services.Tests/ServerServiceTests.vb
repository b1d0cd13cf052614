Imports DynamicData
Imports ixdeMex.GeoServer.GeoExplorerServerSelector.Types
Imports NHibernate.Linq
Imports Xunit

''' <summary>
''' ServerService on a real GeoExplorer.db (SQLite) in a temp folder.
''' </summary>
Public Class ServerServiceTests
  Implements IDisposable

  ''' <summary>
  ''' Each test gets a fresh TempFolder and so an empty GeoExplorer.db, and Dispose deletes the
  ''' folder afterwards.
  ''' </summary>
  Private ReadOnly _Folder As New TempFolder
  Private ReadOnly _Factory As SQLiteLegacySettingsSessionFactory
  Private ReadOnly _Service As ServerService

  Public Sub New()
    _Factory = New SQLiteLegacySettingsSessionFactory(_Folder.File("GeoExplorer.db"))
    _Service = New ServerService(_Factory)
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    _Folder.Dispose()
  End Sub

  ''' <summary>
  ''' RowCount opens its own session and counts Server rows directly in the database, independent of
  ''' the lists the service returns.
  ''' </summary>
  Private Function RowCount() As Integer
    Using session = _Factory.Create
      Return session.Query(Of Server)().Count()
    End Using
  End Function

  Private Async Function AddAsync(name As String, application As ApplicationSource, Optional isDefault As Boolean = False) As Task(Of Server)
    ' Host is derived from the name, so "alpha" gets "alpha:13020".
    Dim server As New Server With {.Name = name, .Host = name & ":13020", .Application = application, .Default = isDefault}
    Await _Service.SaveServerAsync(server)
    Return server
  End Function

  <Fact>
  Public Async Function SaveServerAsync_InsertsANewServer_UpdatesAnEditedOne_AndTheListFollows() As Task
    ' GetServersAsync returns a keyed cache; subscribing through Connect records the reason of
    ' every change the cache reports.
    Dim servers = Await _Service.GetServersAsync(ApplicationSource.Launcher)
    Dim reasons As New List(Of ChangeReason)
    Using servers.Connect().Subscribe(Sub(changes) reasons.AddRange(changes.Select(Function(x) x.Reason)))

      Dim added = Await AddAsync("alpha", ApplicationSource.Launcher)
      ' The settings dialog saves a new instance that carries the edited row's ID.
      Dim edited As New Server With {.ID = added.ID, .Name = "beta", .Host = "beta", .Application = ApplicationSource.Launcher,
                                     .Authentication = CredentialsAuthenticationMode.ActiveDirectory}
      ' Saving a different instance with an existing ID updates that row instead of inserting one,
      ' so the row count stays 1, the cache reports Update, and it now holds the edited instance.
      Await _Service.SaveServerAsync(edited)

      Assert.Equal(1, RowCount())
      Dim stored = Await _Service.GetServerAsync(added.ID)
      Assert.Equal("beta", stored.Name)
      Assert.Equal(CredentialsAuthenticationMode.ActiveDirectory, stored.Authentication)
      Assert.Equal("Add,Update", String.Join(",", reasons))
      Assert.Same(edited, servers.Lookup(added.ID).Value)

      ' A rename saves the cached instance itself: the row changes, the list's item stays.
      edited.Name = "gamma"
      Await _Service.SaveServerAsync(edited)
      Assert.Equal("gamma", (Await _Service.GetServerAsync(added.ID)).Name)
      ' Saving the instance the cache already holds changes the row but emits no further change,
      ' so the count stays at 2.
      Assert.Equal(2, reasons.Count)
    End Using
  End Function

  <Fact>
  Public Async Function SetDefaultAsync_ClearsTheOldDefaultOfTheSameApplication() As Task
    Dim oldDefault = Await AddAsync("old", ApplicationSource.Launcher, True)
    Dim newDefault = Await AddAsync("new", ApplicationSource.Launcher)
    Dim explorerDefault = Await AddAsync("explorer", ApplicationSource.Explorer, True)
    Dim servers = Await _Service.GetServersAsync(ApplicationSource.Launcher)

    Await _Service.SetDefaultAsync(newDefault.ID)

    Assert.False((Await _Service.GetServerAsync(oldDefault.ID)).Default)
    Assert.True((Await _Service.GetServerAsync(newDefault.ID)).Default)
    ' Only the default of the same application is cleared, so the Explorer default keeps its flag.
    Assert.True((Await _Service.GetServerAsync(explorerDefault.ID)).Default)
    ' The cached servers follow, so a later save of one of them keeps the flags.
    Assert.False(servers.Lookup(oldDefault.ID).Value.Default)
    Assert.True(servers.Lookup(newDefault.ID).Value.Default)
  End Function

  <Fact>
  Public Async Function GetServersAsync_ListsOneApplication_AndDeleteServerAsyncRemovesRowAndItem() As Task
    Dim launcher = Await AddAsync("launcher", ApplicationSource.Launcher)
    Dim explorer = Await AddAsync("explorer", ApplicationSource.Explorer)

    Dim servers = Await _Service.GetServersAsync(ApplicationSource.Launcher)
    ' The list holds only the Launcher row, keyed by its ID.
    Assert.Equal(New Long() {launcher.ID}, servers.Keys)

    Await _Service.DeleteServerAsync(launcher.ID)

    ' Deleting removes both the cached item and the row; GetServerAsync then returns Nothing for
    ' that ID while the other row remains.
    Assert.Empty(servers.Keys)
    Assert.Null(Await _Service.GetServerAsync(launcher.ID))
    Assert.NotNull(Await _Service.GetServerAsync(explorer.ID))
  End Function

  <Fact>
  Public Async Function GetServersAsync_ForASecondApplication_ListsThatApplicationsServers() As Task
    Await AddAsync("launcher", ApplicationSource.Launcher)
    Dim explorer = Await AddAsync("explorer", ApplicationSource.Explorer)
    ' The Launcher list is loaded first, so the assertion below shows that the Explorer list is
    ' built for its own application and not reused from the first.
    Await _Service.GetServersAsync(ApplicationSource.Launcher)

    Assert.Equal(New Long() {explorer.ID}, (Await _Service.GetServersAsync(ApplicationSource.Explorer)).Keys)
  End Function

  <Fact>
  Public Async Function ARowWrittenBeforeTheAuthenticationColumn_ReadsAsCredentials() As Task
    Dim server As New Server With {.Name = "old", .Application = ApplicationSource.Launcher,
                                   .Authentication = CredentialsAuthenticationMode.ActiveDirectory}
    Await _Service.SaveServerAsync(server)
    Using session = _Factory.Create
      ' Dropping the column leaves a database shaped as it was before the column existed.
      session.CreateSQLQuery("ALTER TABLE Server DROP COLUMN Authentication").ExecuteUpdate()
    End Using

    ' The next start updates the schema of the old database; the old row gets the default value.
    Dim reopenedFactory As New SQLiteLegacySettingsSessionFactory(_Folder.File("GeoExplorer.db"))

    ' Reading through a new ServerService on the reopened factory yields Credentials for the old
    ' row.
    Assert.Equal(CredentialsAuthenticationMode.Credentials, (Await New ServerService(reopenedFactory).GetServerAsync(server.ID)).Authentication)
    Using session = reopenedFactory.Create
      Dim column = session.CreateSQLQuery("SELECT Authentication FROM Server WHERE ID = :id").SetParameter("id", server.ID).UniqueResult()
      ' The stored column holds 0; Convert.ToString lets it be compared as text whatever numeric
      ' type the query returns.
      Assert.Equal("0", Convert.ToString(column))
    End Using
  End Function

End Class
