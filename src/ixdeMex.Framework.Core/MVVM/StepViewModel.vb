' Holds the state of one wizard step and wires its Back and Next commands. The constructor builds
' both commands, with their enabled state driven by observed properties of this step. It wraps
' them in CommandViewModel entries next to the close command, which it relabels as Cancel, and
' ties the Back entry's visibility to PreviousStep. The wizard links (Steps, PreviousStep,
' NextStep, IsFirst, IsLast, IsCurrent) have Friend setters, so only code in this assembly places
' a step in a sequence. BackAsync and NextAsync are overridable hooks that run when the commands
' execute.
Imports System.Reactive
Imports System.Reactive.Linq
Imports DynamicData.Binding

Namespace MVVM
   ''' <summary>
   ''' A base class for a step in a wizard
   ''' </summary>
   Public Class StepViewModel
      Inherits ValidatablePageViewModel

      ''' <summary>
      ''' Both flags start True, so a step can navigate until a derived step clears one through the
      ''' protected setters.
      ''' </summary>
      Private _CanNavigateBack As Boolean = True
      Private _CanNavigateNext As Boolean = True
      Private _Steps As IReadOnlyList(Of StepViewModel)
      Private _PreviousStep As StepViewModel
      Private _NextStep As StepViewModel
      Private _Description As String
      Private _StepNumber As Integer
      Private _IsFirst As Boolean
      Private _IsLast As Boolean
      Private _IsCurrent As Boolean
      Private _IsComplete As Boolean

      Sub New()
         ' Back is enabled only while both CanNavigateBack is True and PreviousStep is set. For
         ' example, a step with no PreviousStep stays disabled even when CanNavigateBack is True.
         ' DisposeWith(Me) ties the command's lifetime to this view model.
         _BackCommand = Me _
            .CreateCommand(
               AddressOf BackAsync,
               Me.WhenChanged(Function(x) x.CanNavigateBack, Function(x) x.PreviousStep, Function(x, canBack, prevStep) canBack AndAlso prevStep IsNot Nothing),
               Nothing) _
            .DisposeWith(Me)

         ' Next depends only on CanNavigateNext, not on NextStep, so the last step's Next stays
         ' enabled unless that flag is cleared.
         _NextCommand = Me _
            .CreateCommand(
               AddressOf NextAsync,
               Me.WhenValueChanged(Function(x) x.CanNavigateNext),
               Nothing) _
            .DisposeWith(Me)

         _BackCommandDescription = New CommandViewModel(BackCommand, My.Resources.Labels.Back, False, False, Nothing)
         _NextCommandDescription = New CommandViewModel(NextCommand, My.Resources.Labels.NextLabel, True, False, Nothing)

         ' The inherited close entry becomes a non-default Cancel action.
         CloseCommandDescription.IsDefault = False
         CloseCommandDescription.Title = My.Resources.Labels.Cancel

         ' Back is added before Next, so it precedes Next in Commands.
         Commands.Add(BackCommandDescription)
         Commands.Add(NextCommandDescription)

         ' Hides the Back entry whenever PreviousStep is Nothing, such as on a first step, and
         ' shows it once a previous step is assigned.
         Me.WhenValueChanged(Function(x) x.PreviousStep) _
            .Select(Function(x) x IsNot Nothing) _
            .Subscribe(Sub(x) BackCommandDescription.IsVisible = x) _
            .DisposeWith(Me)
      End Sub

      Public ReadOnly Property BackCommand() As IObservableCommand

      Public ReadOnly Property NextCommand() As IObservableCommand

      Public ReadOnly Property BackCommandDescription() As CommandViewModel

      Public ReadOnly Property NextCommandDescription() As CommandViewModel

      Public Property CanNavigateBack As Boolean
         Get
            Return _CanNavigateBack
         End Get
         Protected Set(value As Boolean)
            ' The setter is protected, so only the step itself or a derived step decides whether
            ' Back is allowed.
            Me.SetValue(_CanNavigateBack, value, Nothing, "CanNavigateBack", False)
         End Set
      End Property

      Public Property CanNavigateNext As Boolean
         Get
            Return _CanNavigateNext
         End Get
         Protected Set(value As Boolean)
            Me.SetValue(_CanNavigateNext, value, Nothing, "CanNavigateNext", False)
         End Set
      End Property

      Public Property Steps As IReadOnlyList(Of StepViewModel)
         Get
            Return _Steps
         End Get
         Friend Set(value As IReadOnlyList(Of StepViewModel))
            Me.SetValue(_Steps, value, Nothing, "Steps", False)
         End Set
      End Property

      Public Property PreviousStep As StepViewModel
         Get
            Return _PreviousStep
         End Get
         Friend Set(value As StepViewModel)
            Me.SetValue(_PreviousStep, value, Nothing, "PreviousStep", False)
         End Set
      End Property

      Public Property NextStep As StepViewModel
         Get
            Return _NextStep
         End Get
         Friend Set(value As StepViewModel)
            Me.SetValue(_NextStep, value, Nothing, "NextStep", False)
         End Set
      End Property

      Public Property Description As String
         Get
            Return _Description
         End Get
         Set(value As String)
            Me.SetValue(_Description, value, Nothing, "Description", False)
         End Set
      End Property

      Public Property StepNumber As Integer
         Get
            Return _StepNumber
         End Get
         Set(value As Integer)
            Me.SetValue(_StepNumber, value, Nothing, "StepNumber", False)
         End Set
      End Property

      Public Property IsFirst As Boolean
         Get
            Return _IsFirst
         End Get
         Friend Set(value As Boolean)
            Me.SetValue(_IsFirst, value, Nothing, "IsFirst", False)
         End Set
      End Property

      Public Property IsLast As Boolean
         Get
            Return _IsLast
         End Get
         Friend Set(value As Boolean)
            Me.SetValue(_IsLast, value, Nothing, "IsLast", False)
         End Set
      End Property

      Public Property IsCurrent As Boolean
         Get
            Return _IsCurrent
         End Get
         Friend Set(value As Boolean)
            Me.SetValue(_IsCurrent, value, Nothing, "IsCurrent", False)
         End Set
      End Property

      Public Property IsComplete As Boolean
         Get
            Return _IsComplete
         End Get
         Set(value As Boolean)
            Me.SetValue(_IsComplete, value, Nothing, "IsComplete", False)
         End Set
      End Property

      Protected Overridable Function BackAsync() As Global.System.Threading.Tasks.Task
         Return Global.System.Threading.Tasks.Task.CompletedTask
      End Function

      ''' <summary>
      ''' Validate runs before completion, but its outcome is not checked here, so the returned task
      ''' completes either way. An override that does not call the base skips validation.
      ''' </summary>
      Protected Overridable Function NextAsync() As Global.System.Threading.Tasks.Task
         Validate()

         Return Global.System.Threading.Tasks.Task.CompletedTask
      End Function
   End Class
End Namespace
