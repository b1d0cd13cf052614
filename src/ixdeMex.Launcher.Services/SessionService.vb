' Keeps one current Session in memory and moves it to and from the database. Load and Create set
' the current session, Update and Reload work on it, and Delete clears it, so one of the first two
' must run before the others. Every call opens its own database session and disposes it before
' returning, so the current instance is always detached.
Imports System.Threading.Tasks
Imports ixdeMex.Framework.Core
Imports ixdeMex.GeoServer.Launcher.Comms

Namespace ixdeMex.Launcher.Services
Public Class SessionService
    Implements ISessionService

    Private ReadOnly _SessionFactory As ILegacySettingsSessionFactory
    Private _CurrentSession As Session

    Public ReadOnly Property CurrentSession As Session Implements ISessionService.CurrentSession
        Get
            Return _CurrentSession
        End Get
    End Property

    Public Sub New(sessionFactory As ILegacySettingsSessionFactory)
        If sessionFactory Is Nothing Then
            Throw New ArgumentNullException(NameOf(sessionFactory))
        End If
        _SessionFactory = sessionFactory
    End Sub

    Public Function Load(id As Long) As Session Implements ISessionService.Load
        ' An unknown ID returns Nothing, which then clears the current session.
        _CurrentSession = GetByID(id)
        Return CurrentSession
    End Function

    Public Sub Update() Implements ISessionService.Update
        Using session = _SessionFactory.Create
            ' Throws when no session is current; only Updated is stamped here and Created stays as
            ' it was.
            CurrentSession.Updated = Date.Now
            session.Save(CurrentSession)
            session.Flush()
        End Using
    End Sub

    Public Function UpdateAsync() As Task Implements ISessionService.UpdateAsync
        ' Runs the same synchronous Update on a thread-pool thread.
        Return System.Threading.Tasks.Task.Run(Sub() Update())
    End Function

    Private Function GetByID(id As Long) As Session
        Dim result As Session
        Using session = _SessionFactory.Create
            result = session.[Get](Of Session)(id)
        End Using
        Return result
    End Function

    Public Sub Create(newSession As Session) Implements ISessionService.Create
        Using session = _SessionFactory.Create
            newSession.Created = Date.Now
            session.Save(newSession)
            session.Flush()
        End Using
        ' Save has filled in the identity ID by now, so Reload and Update can find this row.
        _CurrentSession = newSession
    End Sub

    Public Function Reload() As Session Implements ISessionService.Reload
        If CurrentSession Is Nothing Then Throw New ArgumentNullException(NameOf(CurrentSession))
        ' Replaces the in-memory instance with a fresh read, so any unsaved changes are dropped.
        _CurrentSession = GetByID(CurrentSession.ID)
        Return CurrentSession
    End Function

    Public Sub Delete() Implements ISessionService.Delete
        If CurrentSession IsNot Nothing Then
            Try
                Using session = _SessionFactory.Create
                    session.Delete(CurrentSession)
                    session.Flush()
                End Using
            Catch ex As Exception

            End Try
            ' Cleared whether or not the delete above succeeded.
            _CurrentSession = Nothing
        End If
    End Sub
End Class
End Namespace
