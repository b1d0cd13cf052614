' Base class for pages that have a save command. The command runs only while the page is not busy.
' It validates first, then calls the subclass's Save and resets progress. Finally it closes the
' page, unless a subclass has turned CloseOnSave off.
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM

    Public MustInherit Class SavePageViewModel : Inherits ValidatablePageViewModel

        Private _CanSave As Boolean
        ''' <summary>
        ''' Starts as True, so a successful save closes the page by default.
        ''' </summary>
        Private _CloseOnSave As Boolean = True
        Private ReadOnly _SaveCommand As IObservableCommand = ExecuteCommand(AddressOf ExecuteSaveAsync, WhenNotBusy)
        Private ReadOnly _SaveCommandDescription As CommandViewModel = New CommandViewModel(_SaveCommand, My.Resources.Labels.Save, True)

        Protected Property CanSave As Boolean
            Get
                Return _CanSave
            End Get
            Set(value As Boolean)
                SetValue(_CanSave, value, Nothing, NameOf(CanSave), False)
            End Set
        End Property

        Protected Property CloseOnSave As Boolean
            Get
                Return _CloseOnSave
            End Get
            Set(value As Boolean)
                _CloseOnSave = value
            End Set
        End Property

        Public ReadOnly Property SaveCommand As IObservableCommand
            Get
                Return _SaveCommand
            End Get
        End Property

        Public ReadOnly Property SaveCommandDescription As CommandViewModel
            Get
                Return _SaveCommandDescription
            End Get
        End Property

        Private Async Function ExecuteSaveAsync() As Task
            ' Any failed rule ends the run with an exception before Save runs, so nothing is saved
            ' and the page stays open.
            If Validator.Validate().Any(Function(x) Not x.IsValid) Then _
                Throw New ValidationException(ValidationMessages.DefaultError)


            Await Save()

            ' Runs after Save completes, so the progress shown during saving is cleared before the
            ' page may close.
            Progress.Reset()

            If CloseOnSave Then RequestClose()
        End Function

        Protected MustOverride Function Save() As Task
    End Class
End Namespace
