Namespace ixdeMex.Launcher.Services

  ''' <summary>
  ''' NHibernate driver over Mono's own SQLite provider (Mono.Data.Sqlite, over the system
  ''' libsqlite3). The session factories use it when running on Mono, where SQLite20Driver's
  ''' System.Data.SQLite is not available; elsewhere they keep SQLite20Driver.
  ''' </summary>
  Public Class MonoSqliteDriver
    Inherits NHibernate.Driver.ReflectionBasedDriver

    Public Sub New()
      MyBase.New("Mono.Data.Sqlite", "Mono.Data.Sqlite, Version=4.0.0.0, Culture=neutral, PublicKeyToken=0738eb9f132ed756", "Mono.Data.Sqlite.SqliteConnection", "Mono.Data.Sqlite.SqliteCommand")
    End Sub

    ''' <summary>
    ''' True when this process runs on the Mono runtime.
    ''' </summary>
    Public Shared ReadOnly Property IsMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    Public Overrides ReadOnly Property UseNamedPrefixInSql As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property UseNamedPrefixInParameter As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides ReadOnly Property NamedPrefix As String
      Get
        Return "@"
      End Get
    End Property

    Public Overrides ReadOnly Property SupportsMultipleOpenReaders As Boolean
      Get
        Return False
      End Get
    End Property

  End Class

End Namespace
