' Builds one NHibernate session factory for a SQLite database file that holds the FileCache
' mapping, and opens new sessions from it. The constructor makes sure the folder exists, sets up
' the driver and connection, compiles the mapping, updates the schema and then builds the factory.
' This setup runs once per instance, while Create only opens a session for each operation.
Imports NHibernate
Imports NHibernate.Cfg
Imports NHibernate.Cfg.MappingSchema
Imports NHibernate.Mapping.ByCode
Imports NHibernate.Dialect
Imports NHibernate.Driver
Imports NHibernate.Tool.hbm2ddl
Imports System.IO

Namespace ixdeMex.Launcher.Services
    Public Class SQLiteFileCacheSessionFactory
        Implements IFileCacheSessionFactory
        Private ReadOnly _SessionFactory As NHibernate.ISessionFactory
        Public Sub New(databasePath As String)
            If String.IsNullOrEmpty(databasePath) Then Throw New ArgumentNullException(NameOf(databasePath))
            Directory.CreateDirectory(Path.GetDirectoryName(databasePath))
            _SessionFactory = CreateSessionFactory(databasePath)
        End Sub

        Private Function CreateSessionFactory(databasePath As String) As NHibernate.ISessionFactory

            Dim configuration = New Configuration()
            configuration.DataBaseIntegration(Sub(db)
                                                  db.ConnectionProvider(Of DriverConnectionProvider)()
                                                  db.Dialect(Of SQLiteDialect)()
                                                  db.Driver(Of SQLite20Driver)()
                                                  ' Under Mono, this later Driver call replaces the
                                                  ' SQLite20Driver set on the line above.
                                                  If MonoSqliteDriver.IsMono Then db.Driver(Of MonoSqliteDriver)()
                                                  db.KeywordsAutoImport = Hbm2DDLKeyWords.AutoQuote
                                                  db.IsolationLevel = System.Data.IsolationLevel.ReadCommitted
                                                  ' FailIfMissing=false lets SQLite create the
                                                  ' database file on first use, so the constructor
                                                  ' only has to create its directory.
                                                  db.ConnectionString = $"Data Source={databasePath};Pooling=true;FailIfMissing=false;BinaryGUID=false;New=false;Compress=true;Version=3"
                                              End Sub)
            Dim modelMapper = New ModelMapper()

            modelMapper.AddMappings(New System.Type() {GetType(FileCacheMapping)})

            Dim hbmMapping As HbmMapping = modelMapper.CompileMappingForAllExplicitlyAddedEntities()


            configuration.AddMapping(hbmMapping)
            Dim schemaExport = New SchemaUpdate(configuration)


            ' SchemaUpdate adds missing tables or columns to match the mapping without dropping
            ' existing data; the arguments write the script to standard output and also apply it
            ' to the database.
            schemaExport.Execute(True, True)

            Return configuration.BuildSessionFactory()

        End Function
        Public Function Create() As NHibernate.ISession Implements IFileCacheSessionFactory.Create
            Return _SessionFactory.OpenSession()
        End Function

    End Class
End Namespace
