' Keeps a file cache keyed by hash in a database, using sessions from an injected factory. Each
' call opens its own short-lived session and flushes any write before the session is disposed, so
' no session state is shared between calls.
Imports ixdeMex.Launcher.Services.Entities
Imports NHibernate

Namespace ixdeMex.Launcher.Services
Public Class FileCacheService
    Implements IFileCacheService
    Private ReadOnly _SessionFactory As IFileCacheSessionFactory

    Public Sub New(sessionFactory As IFileCacheSessionFactory)
        If sessionFactory Is Nothing Then Throw New ArgumentNullException(NameOf(sessionFactory))
        _SessionFactory = sessionFactory
    End Sub

    Public Function GetFile(hash As String, version As String) As FileCache Implements IFileCacheService.GetFile
        Using session = _SessionFactory.Create()
            Dim cachedFile = session.[Get](Of FileCache)(hash)
            ' A found entry whose stored version differs is given the requested version and saved;
            ' an unknown hash returns Nothing and creates no row.
            If cachedFile IsNot Nothing AndAlso cachedFile.Version <> version Then
                cachedFile.Version = version
                session.Save(cachedFile)
                session.Flush()
            End If
            Return cachedFile
        End Using
    End Function

    Public Sub AddFile(hash As String, fileName As String, version As String, data As Byte()) Implements IFileCacheService.AddFile
        Dim cachedFile = New FileCache With {.ID = hash, .FileName = fileName, .Version = version, .Data = data}
        Using session = _SessionFactory.Create()
            session.Save(cachedFile)
            session.Flush()
        End Using
    End Sub
End Class
End Namespace
