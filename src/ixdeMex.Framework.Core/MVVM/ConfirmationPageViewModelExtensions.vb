Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM
Public Module ConfirmationPageViewModelExtensions

    ''' <summary>
    ''' Opens the confirmation page without waiting for the user's answer.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Sub NavigateConfirm(nav As NavigationManager, context As NavigationContext, title As String, message As String)
        ' Title and message reach the confirmation view model wrapped in one ConfirmationContext,
        ' the context type both methods here pass on.
        Dim vmContext As New ConfirmationContext(title, message)
        nav.Navigate(Of ConfirmationPageViewModel, ConfirmationContext)(context, vmContext)
    End Sub

    ''' <summary>
    ''' Unlike NavigateConfirm, this awaits the confirmation page and returns the Boolean that
    ''' NavigateWithResultAsync yields for it, so callers can branch on the user's answer.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Async Function NavigateConfirmAsync(nav As NavigationManager, context As NavigationContext, title As String, message As String) As Task(Of Boolean)
        Dim vmContext As New ConfirmationContext(title, message)
        Return Await nav.NavigateWithResultAsync(Of ConfirmationPageViewModel, ConfirmationContext, Boolean)(context, vmContext)
    End Function
End Module
End Namespace
