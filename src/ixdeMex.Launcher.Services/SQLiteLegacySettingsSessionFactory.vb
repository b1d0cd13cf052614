Imports System.IO
Imports NHibernate

Namespace ixdeMex.Launcher.Services
Public Class SQLiteLegacySettingsSessionFactory
    Implements ILegacySettingsSessionFactory

    Private ReadOnly _SessionFactory As ISessionFactory

    Public Sub New(databasePath As String)
        ' Both Nothing and an empty path are rejected here.
        If String.IsNullOrEmpty(databasePath) Then
            Throw New ArgumentNullException(NameOf(databasePath))
        End If
        'Make sure that the parent directory is created, SQLite won't.
        Directory.CreateDirectory(Path.GetDirectoryName(databasePath))
        _SessionFactory = CreateSessionFactory(databasePath)
    End Sub

    Private Function CreateSessionFactory(databasePath As String) As ISessionFactory
        'Configuration
        Dim configuration = New NHibernate.Cfg.Configuration
        configuration.DataBaseIntegration(Sub(db)
                                              With db
                                                  .ConnectionProvider(Of NHibernate.Connection.DriverConnectionProvider)()
                                                  .Dialect(Of NHibernate.Dialect.SQLiteDialect)()
                                                  .Driver(Of NHibernate.Driver.SQLite20Driver)()
                                                  ' Called after the generic driver, so on Mono this
                                                  ' later registration replaces it.
                                                  If MonoSqliteDriver.IsMono Then .Driver(Of MonoSqliteDriver)()
                                                  ' Table and column names that are SQL keywords, such
                                                  ' as a Version column, are quoted in the generated
                                                  ' DDL.
                                                  .KeywordsAutoImport = NHibernate.Cfg.Hbm2DDLKeyWords.AutoQuote
                                                  .IsolationLevel = Data.IsolationLevel.ReadCommitted
                                                  .ConnectionString = $"Data Source={databasePath};Pooling=true;FailIfMissing=false;BinaryGUID=false;New=false;Compress=true;Version=3"
                                              End With
                                          End Sub)
        'Class mappings
        Dim modelMapper As NHibernate.Mapping.ByCode.ModelMapper = New NHibernate.Mapping.ByCode.ModelMapper()
        ' Only these explicitly added mappings are compiled, so an entity left out of this list
        ' gets no table.
        modelMapper.AddMappings({GetType(ErrorMessageMapping), GetType(ServerMapping), GetType(SessionMapping), GetType(VersionMapping)})
        configuration.AddMapping(modelMapper.CompileMappingForAllExplicitlyAddedEntities)
        'Check if the database schema for the model is already created. If not, let's create it.
        Dim schemaUpdate = New NHibernate.Tool.hbm2ddl.SchemaUpdate(configuration)
        ' Runs against the live database on every construction, so the file must be writable by
        ' then; it only adds to the schema and never drops tables.
        schemaUpdate.Execute(True, True)
        'Make an sessionFactory
        Dim sessionFactory = configuration.BuildSessionFactory()
        GEMigrationsFix(sessionFactory)
        Return sessionFactory
    End Function

    Private Sub GEMigrationsFix(factory As ISessionFactory)
        Using conn = factory.OpenSession()
            ' Sets SQLite's user_version header to 1 each time the factory is built, overwriting
            ' any earlier value.
            conn.CreateSQLQuery("PRAGMA user_version = 1").UniqueResult()
        End Using
    End Sub

    ''' <summary>
    ''' Each call opens a new, independent session, which the caller owns and must dispose.
    ''' </summary>
    Public Function Create() As NHibernate.ISession Implements ILegacySettingsSessionFactory.Create
        Return _SessionFactory.OpenSession()
    End Function
End Class
End Namespace
