Namespace MVVM
''' <summary>
''' A page hosting the steps of a wizard, one of which is selected. Each step is navigated to the
''' first time it is selected and keeps its state while the others are shown.
''' </summary>
Public Class StepsHostPageViewModel
    Inherits ChildHostNavigateOnFirstSelectionPageViewModel(Of StepViewModel)
End Class
End Namespace
