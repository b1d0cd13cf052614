Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM
''' <summary>
''' Extensions Methods for Navigating to the NamePage
''' </summary>
Public Module NamePageViewModelExtensions

    ''' <summary>
    ''' Helper Method for Navigating with a Context of Name
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateName(nav As NavigationManager, context As NavigationContext, currentName As String, taskFactory As Func(Of String, Task), Optional title As String = Nothing, Optional actionTitle As String = Nothing)
        ' Arguments pass through unchecked. title and actionTitle stay Nothing unless given.
        Dim nameCtx As New NameContext(currentName, taskFactory, title, actionTitle)
        nav.Navigate(Of NamePageViewModel, NameContext)(context, nameCtx)
    End Sub

End Module
End Namespace
