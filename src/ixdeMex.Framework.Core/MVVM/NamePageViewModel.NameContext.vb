' Lets the user enter or edit a single name and passes the result to a caller-supplied callback on
' save. The constructor sets default labels and makes Name required. OnNavigate loads the current
' name and the callback and can replace the titles. Save then hands the entered name to that
' callback.
Imports System.Threading.Tasks
Imports ixdeMex.Framework.Core.Navigation
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
    Public Class NamePageViewModel
        Inherits SavePageViewModel
        Implements INavigateTo(Of NameContext)

        Public Sub New()
            _FieldTitle = My.Resources.Labels.Name
            Title = My.Resources.Labels.Save

            ' Declares Name as required through the inherited rule API, so an empty name fails
            ' validation.
            RuleFor(Of String)(Function(x) x.Name).Required()
        End Sub

        Public Property Name As String
            Get
                Return _Name
            End Get
            Set(value As String)
                SetValue(_Name, value)
            End Set
        End Property
        Private _Name As String

        Public Property FieldTitle As String
            Get
                Return _FieldTitle
            End Get
            Set(value As String)
                SetValue(_FieldTitle, value)
            End Set
        End Property
        Private _FieldTitle As String

        Public Function OnNavigate(context As NameContext) As Task Implements INavigateTo(Of NameContext).OnNavigate
            Name = context.CurrentName
            _TaskFactory = context.TaskFactory
            ' Titles are replaced only when the context supplies non-empty text, so the
            ' constructor defaults remain otherwise.
            If Not String.IsNullOrEmpty(context.Title) Then
                Title = context.Title
            End If

            If Not String.IsNullOrEmpty(context.ActionTitle) Then
                GetCommand(SaveCommand).Title = context.ActionTitle
            End If

            Return Task.CompletedTask
        End Function
        Private _TaskFactory As Func(Of String, Task)

        Protected Overrides Async Function Save() As Task
            ' Passes the current Name to the callback stored by OnNavigate, so OnNavigate must
            ' have run before saving.
            Await _TaskFactory.Invoke(Name)
        End Function
    End Class
End Namespace
