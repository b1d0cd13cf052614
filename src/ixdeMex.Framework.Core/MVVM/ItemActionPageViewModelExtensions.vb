' Extension methods that open ItemActionPageViewModel through a NavigationManager for a set of
' typed items. Every overload ends in the first NavigateItemAction, which packs everything into an
' ItemActionContext. The IName overloads supply x.Name as the name getter, and the Save, Delete,
' Confirm and ConfirmWarning variants fill in the title, action label, message and style from the
' Labels resources.
Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM
''' <summary>
''' Extensions Methods for Navigating to the ItemPage
''' </summary>
Public Module ItemActionPageViewModelExtensions

    ''' <summary>
    ''' Helper Method for Navigating with a Context of Performing an Item Action
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemAction(Of T)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemNameGetter As Func(Of T, String), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task), title As String, actionName As String, message As String, style As ItemActionStyle)
        ' The lambdas adapt the typed delegates to the Object-based ones that the context stores,
        ' and DirectCast back to T holds because every stored item came from items, an
        ' IEnumerable(Of T). Only items is checked for Nothing by the context. A Nothing
        ' itemNameGetter or itemTaskFactory passes, because the lambdas wrapping them are never
        ' Nothing, and it fails only when one of them is invoked.
        Dim ctx As New ItemActionContext(items, Function(_item) itemNameGetter(DirectCast(_item, T)), Function(_item, ct) itemTaskFactory(DirectCast(_item, T), ct), title, actionName, message, style)
        nav.Navigate(Of ItemActionPageViewModel, ItemActionContext)(context, ctx)
    End Sub

    ''' <summary>
    ''' Helper Method for Navigating with a Context of Performing an Item Action
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemAction(Of T As IName)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task), title As String, actionName As String, message As String, style As ItemActionStyle)
        ' Passing a Name lambda makes this call bind to the overload above that takes a name
        ' getter, since T is known to implement IName.
        NavigateItemAction(nav, context, items, Function(x) x.Name, itemTaskFactory, title, actionName, message, style)
    End Sub

    ''' <summary>
    ''' Save preset: the title is the Confirm and Save resource labels joined by a single space, the
    ''' action label is Save, the message is SaveConfirmation and the style is ItemActionStyle.Save.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemSave(Of T)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemNameGetter As Func(Of T, String), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task))
        NavigateItemAction(nav, context, items, itemNameGetter, itemTaskFactory, $"{My.Resources.Labels.Confirm} {My.Resources.Labels.Save}", My.Resources.Labels.Save, My.Resources.Labels.SaveConfirmation, ItemActionStyle.Save)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemSave(Of T As IName)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task))
        ' Name-based shortcut that forwards to the Save overload above with x.Name as the getter.
        NavigateItemSave(nav, context, items, Function(x) x.Name, itemTaskFactory)
    End Sub

    ''' <summary>
    ''' Delete preset, built like the Save one but with the Delete label, the DeleteConfirmation
    ''' message and ItemActionStyle.Delete.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemDelete(Of T)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemNameGetter As Func(Of T, String), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task))
        NavigateItemAction(nav, context, items, itemNameGetter, itemTaskFactory, $"{My.Resources.Labels.Confirm} {My.Resources.Labels.Delete}", My.Resources.Labels.Delete, My.Resources.Labels.DeleteConfirmation, ItemActionStyle.Delete)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemDelete(Of T As IName)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task))
        NavigateItemDelete(nav, context, items, Function(x) x.Name, itemTaskFactory)
    End Sub

    ''' <summary>
    ''' Confirm preset: the Confirm label serves as both title and action name, and the caller
    ''' supplies the message.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemConfirm(Of T)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemNameGetter As Func(Of T, String), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task), message As String)
        NavigateItemAction(nav, context, items, itemNameGetter, itemTaskFactory, My.Resources.Labels.Confirm, My.Resources.Labels.Confirm, message, ItemActionStyle.Confirm)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemConfirm(Of T As IName)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task), message As String)
        NavigateItemConfirm(nav, context, items, Function(x) x.Name, itemTaskFactory, message)
    End Sub

    ''' <summary>
    ''' Same as NavigateItemConfirm except that the style is ItemActionStyle.ConfirmWarning.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemConfirmWarning(Of T)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemNameGetter As Func(Of T, String), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task), message As String)
        NavigateItemAction(nav, context, items, itemNameGetter, itemTaskFactory, My.Resources.Labels.Confirm, My.Resources.Labels.Confirm, message, ItemActionStyle.ConfirmWarning)
    End Sub

    ''' <summary>
    ''' Like the other IName overloads here, this one mirrors the method above it and passes x.Name,
    ''' so the items need no separate getter.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateItemConfirmWarning(Of T As IName)(nav As NavigationManager, context As NavigationContext, items As IEnumerable(Of T), itemTaskFactory As Func(Of T, System.Threading.CancellationToken, Task), message As String)
        NavigateItemConfirmWarning(nav, context, items, Function(x) x.Name, itemTaskFactory, message)
    End Sub

End Module
End Namespace
