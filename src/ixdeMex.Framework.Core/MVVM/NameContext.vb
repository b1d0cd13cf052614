' Read-only bundle handed to NamePageViewModel by NavigateName: the current name, a task factory
' that receives a name, and an optional title and action title.
Namespace MVVM
Public Class NameContext

    Private _CurrentName As String
    Private _TaskFactory As Func(Of String, Task)
    Private _Title As String
    Private _ActionTitle As String

    ''' <summary>
    ''' Nothing is validated here: currentName and taskFactory may be Nothing, and title and
    ''' actionTitle default to Nothing when omitted.
    ''' </summary>
    Public Sub New(currentName As String, taskFactory As Func(Of String, Task), Optional title As String = Nothing, Optional actionTitle As String = Nothing)
        _CurrentName = currentName
        _TaskFactory = taskFactory
        _Title = title
        _ActionTitle = actionTitle
    End Sub

    Public ReadOnly Property CurrentName As String
        Get
            Return _CurrentName
        End Get
    End Property

    Public ReadOnly Property TaskFactory As Func(Of String, Task)
        Get
            Return _TaskFactory
        End Get
    End Property

    Public ReadOnly Property Title As String
        Get
            Return _Title
        End Get
    End Property

    Public ReadOnly Property ActionTitle As String
        Get
            Return _ActionTitle
        End Get
    End Property

End Class
End Namespace
