' Backs a page that edits one name and saves it through a callback supplied by navigation.
' OnNavigate copies the current name and the task factory from the NameContext, and replaces the
' page title and the save command's title only when the context provides non-empty ones. Save then
' awaits that factory with the edited Name.
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
Public Class NamePageViewModel
    Inherits SavePageViewModel
    Implements INavigateTo(Of NameContext)

    Public Sub New()
        _FieldTitle = My.Resources.Labels.Name
        Title = My.Resources.Labels.Save
        ' Registers a required rule on Name with the validation extensions.
        Me.RuleFor(Function(x) x.Name).Required(Nothing)
    End Sub

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            Me.SetValue(_Name, value, Nothing, "Name", False)
        End Set
    End Property

    Public Property FieldTitle As String
        Get
            Return _FieldTitle
        End Get
        Set(value As String)
            Me.SetValue(_FieldTitle, value, Nothing, "FieldTitle", False)
        End Set
    End Property

    Public Function OnNavigate(context As NameContext) As Task Implements INavigateTo(Of NameContext).OnNavigate
        Name = context.CurrentName
        _TaskFactory = context.TaskFactory
        If Not String.IsNullOrEmpty(context.Title) Then Title = context.Title
        If Not String.IsNullOrEmpty(context.ActionTitle) Then GetCommand(SaveCommand).Title = context.ActionTitle
        Return Task.CompletedTask
    End Function

    Protected Overrides Async Function Save() As Task
        ' OnNavigate must run first, because until then _TaskFactory is Nothing and this call
        ' throws.
        Await _TaskFactory(Name)
    End Function

    Private _Name As String
    Private _FieldTitle As String
    Private _TaskFactory As NameContext.NameTaskFactory
End Class
End Namespace
