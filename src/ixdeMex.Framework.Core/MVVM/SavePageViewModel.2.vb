' Saves a validatable page. It shows an indeterminate saving progress, runs every validator and
' throws with the default message if any result is invalid, awaits Save, resets progress, and
' closes when CloseOnSave is set.
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
Partial Public MustInherit Class SavePageViewModel
    Inherits ValidatablePageViewModel


#Region "Save"

    Protected Property CanSave As Boolean
        Get
            Return _CanSave
        End Get
        Set(value As Boolean)
            Me.SetValue(_CanSave, value, Nothing, NameOf(CanSave), False)
        End Set
    End Property

    Protected Property CloseOnSave As Boolean

    Private Async Function ExecuteSaveAsync() As Task
        Me.Progress.Update(My.Resources.Actions.Saving)

        Me.Progress.IsIndeterminate = True

        ' Reset and close happen only on success; a validation failure or an exception from Save
        ' leaves the saving text and indeterminate state in place.
        If Me.Validator.Validate.Any(Function(x) Not x.IsValid) Then Throw New Exception(DefaultValidationMessage)

        Await Save()

        Me.Progress.Reset()

        If Me.CloseOnSave Then Me.RequestClose()

    End Function

    ''' <summary>
    ''' Read once from resources when the class is initialized and shared by all instances.
    ''' </summary>
    Public Shared ReadOnly DefaultValidationMessage As String = My.Resources.Validation.DefaultError

    Public ReadOnly Property SaveCommand As IObservableCommand

#End Region

End Class
End Namespace
