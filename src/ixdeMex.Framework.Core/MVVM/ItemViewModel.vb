' Tracks one item through a single asynchronous action and exposes its progress as
' change-notifying properties for binding. Every setter is private, so PerformTaskAsync is the
' only code here that changes this state. It runs the task factory on the item and records either
' success or the error message, without letting the exception escape.
Namespace MVVM
Public Class ItemViewModel
    Inherits NotificationObject

    Private ReadOnly _TaskFactory As Func(Of Object, System.Threading.CancellationToken, Task)

    Private _Item As Object
    Private _ItemName As String

    Private _ErrorMessage As String
    Private _HasError As Boolean
    Private _IsPerformingAction As Boolean
    Private _HasPerformedAction As Boolean

    ''' <summary>
    ''' Item and taskFactory are required, while itemName may be Nothing and is only stored.
    ''' </summary>
    Public Sub New(item As Object, itemName As String, taskFactory As Func(Of Object, System.Threading.CancellationToken, Task))
        If item Is Nothing Then
            Throw New ArgumentNullException("item")
        End If
        If taskFactory Is Nothing Then
            Throw New ArgumentNullException("taskFactory")
        End If

        _Item = item
        _ItemName = itemName
        _TaskFactory = taskFactory
    End Sub

    Public ReadOnly Property Item As Object
        Get
            Return _Item
        End Get
    End Property

    Public ReadOnly Property ItemName As String
        Get
            Return _ItemName
        End Get
    End Property

    Public Overloads Property ErrorMessage As String
        Get
            Return _ErrorMessage
        End Get
        Private Set(value As String)
            Me.SetValue(_ErrorMessage, value, Nothing, "ErrorMessage", False)
        End Set
    End Property

    Public Overloads Property HasError As Boolean
        Get
            Return _HasError
        End Get
        Private Set(value As Boolean)
            Me.SetValue(_HasError, value, Nothing, "HasError", False)
        End Set
    End Property

    Public Overloads Property IsPerformingAction As Boolean
        Get
            Return _IsPerformingAction
        End Get
        Private Set(value As Boolean)
            Me.SetValue(_IsPerformingAction, value, Nothing, "IsPerformingAction", False)
        End Set
    End Property

    Public Overloads Property HasPerformedAction As Boolean
        Get
            Return _HasPerformedAction
        End Get
        Private Set(value As Boolean)
            Me.SetValue(_HasPerformedAction, value, Nothing, "HasPerformedAction", False)
        End Set
    End Property

    ''' <summary>
    ''' If the awaited task throws because it was cancelled, the exception lands in the Catch
    ''' branch, so HasError is set rather than HasPerformedAction.
    ''' </summary>
    Public Async Function PerformTaskAsync(cancelToken As System.Threading.CancellationToken) As Task
        Me.IsPerformingAction = True
        Try
            Await _TaskFactory(Me.Item, cancelToken)
            HasPerformedAction = True
        Catch ex As Exception
            ErrorMessage = ex.Message
            HasError = True
        End Try
        ' Runs after either branch, so the busy flag always drops. HasError and HasPerformedAction
        ' are not reset, so a failure followed by a successful retry leaves both of them True.
        IsPerformingAction = False
    End Function

End Class
End Namespace
