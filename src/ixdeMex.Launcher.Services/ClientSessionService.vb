' Loads, saves and deletes ClientSession entities through NHibernate, opening a fresh session from
' the injected factory for each call and disposing it when the call ends. Reads run without a
' transaction, while each save or delete runs in its own transaction that is committed once the
' change is issued.
Imports NHibernate

Namespace ixdeMex.Launcher.Services
Public Class ClientSessionService
    Implements IClientSessionService

    Private ReadOnly _SessionFactory As ISettingsSessionFactory

    Public Sub New(ByVal sessionFactory As ISettingsSessionFactory)
        ' Failing here keeps a missing factory from surfacing later as a null reference inside a
        ' data call.
        If sessionFactory Is Nothing Then
            Throw New ArgumentNullException("sessionFactory")
        End If
        _SessionFactory = sessionFactory
    End Sub

    Public Async Function GetAsync(ByVal id As Long) As Task(Of ClientSession) Implements IClientSessionService.GetAsync
        Using session As ISession = _SessionFactory.Create()
            ' NHibernate's Get returns Nothing when no row has this id, so callers must handle a
            ' Nothing result.
            Return Await session.GetAsync(Of ClientSession)(id)
        End Using
    End Function

    Public Async Function SaveAsync(ByVal clientSession As ClientSession) As Task Implements IClientSessionService.SaveAsync
        Using session As ISession = _SessionFactory.Create()
            Using transaction As ITransaction = session.BeginTransaction()
                ' SaveOrUpdate inserts an unsaved instance and updates one that already has an
                ' identifier.
                Await session.SaveOrUpdateAsync(clientSession)
                ' If the call above throws, the transaction is disposed without a commit, which
                ' rolls it back.
                Await transaction.CommitAsync()
            End Using
        End Using
    End Function

    Public Async Function DeleteAsync(ByVal clientSession As ClientSession) As Task Implements IClientSessionService.DeleteAsync
        Using session As ISession = _SessionFactory.Create()
            Using transaction As ITransaction = session.BeginTransaction()
                Await session.DeleteAsync(clientSession)
                Await transaction.CommitAsync()
            End Using
        End Using
    End Function
End Class

End Namespace
