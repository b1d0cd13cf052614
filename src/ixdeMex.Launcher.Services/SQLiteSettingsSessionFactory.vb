' Builds one NHibernate session factory over a SQLite file when constructed, and opens a fresh
' session from it on each Create call. The constructor first makes sure the file's folder exists.
' It then configures the driver, dialect and connection string and registers the six entity
' mappings. Finally it runs a schema update before the factory is built. All of this setup cost is
' paid once per instance.
Imports System.IO
Imports NHibernate
Imports NHibernate.Cfg
Imports NHibernate.Mapping.ByCode

Namespace ixdeMex.Launcher.Services

  Public Class SQLiteSettingsSessionFactory
    Implements ISettingsSessionFactory

    Private ReadOnly _SessionFactory As ISessionFactory

    Public Sub New(databasePath As String)

      ' Null or empty paths are rejected before Path.GetDirectoryName or any folder creation sees
      ' them.
      If String.IsNullOrEmpty(databasePath) Then
        Throw New ArgumentNullException(NameOf(databasePath))
      End If

      ' CreateDirectory does nothing when the folder already exists. SQLite can create a missing
      ' database file but not a missing folder.
      System.IO.Directory.CreateDirectory(Path.GetDirectoryName(databasePath))

      _SessionFactory = CreateSessionFactory(databasePath)

    End Sub

    Private Function CreateSessionFactory(databasePath As String) As ISessionFactory

      Dim configuration As New NHibernate.Cfg.Configuration()

      configuration.DataBaseIntegration(Sub(db)
                                          With db
                                            .ConnectionProvider(Of NHibernate.Connection.DriverConnectionProvider)()
                                            .Dialect(Of NHibernate.Dialect.SQLiteDialect)()
                                            .Driver(Of NHibernate.Driver.SQLite20Driver)()
                                            ' On Mono this later Driver call replaces the
                                            ' SQLite20Driver chosen just above.
                                            If MonoSqliteDriver.IsMono Then .Driver(Of MonoSqliteDriver)()
                                            ' AutoQuote quotes reserved words used as table or
                                            ' column names in generated SQL.
                                            .KeywordsAutoImport = Hbm2DDLKeyWords.AutoQuote
                                            .IsolationLevel = System.Data.IsolationLevel.ReadCommitted
                                            ' FailIfMissing=false lets the first open create the
                                            ' database file when it is absent.
                                            .ConnectionString = $"Data Source={databasePath};Pooling=true;FailIfMissing=false;BinaryGUID=false;New=false;Compress=true;Version=3"
                                          End With
                                        End Sub)

      Dim mapper As New ModelMapper()

      mapper.AddMappings(New System.Type() {GetType(ProjectMapping), GetType(ProjectFolderMapping), GetType(DashboardMapping), GetType(DashboardSmartSearchMapping), GetType(DashboardTileMapping), GetType(ClientSessionMapping)})

      configuration.AddMapping(mapper.CompileMappingForAllExplicitlyAddedEntities())

      ' Execute(True, True) prints the schema script and applies it. This adds missing tables and
      ' columns to an existing file without dropping data.
      Call New NHibernate.Tool.hbm2ddl.SchemaUpdate(configuration).Execute(True, True)

      Return configuration.BuildSessionFactory()

    End Function

    Public Function Create() As NHibernate.ISession Implements ISettingsSessionFactory.Create

      Return _SessionFactory.OpenSession()

    End Function

  End Class

End Namespace
