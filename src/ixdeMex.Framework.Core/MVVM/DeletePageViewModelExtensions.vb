Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM
''' <summary>
''' Extensions Methods for Navigating to the DeletePage
''' </summary>
Public Module DeletePageViewModelExtensions

    ''' <summary>
    ''' Helper Method for Navigating with a Context of Delete Items
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateDelete(Of T As IName)(nav As INavigationManager, context As NavigationContext, items As IEnumerable(Of T), deleteItemTaskFactory As Func(Of T, Task), Optional itemTypeName As String = "Item")
        ' The typed factory is wrapped to take Object. DirectCast succeeds because the page only
        ' passes back objects from Items, which are all T. An empty items sequence throws
        ' ArgumentException from DeleteContext. items is enumerated more than once, so a lazy
        ' query runs several times.
        Dim deleteCtx As New DeleteContext(items.Select(Of String)(Function(x) x.Name), items, Function(x) deleteItemTaskFactory(DirectCast(x, T)), itemTypeName)
        nav.Navigate(Of DeletePageViewModel, DeleteContext)(context, deleteCtx)
    End Sub

    ''' <summary>
    ''' Helper Method for Navigating with a Context of Delete an Item
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateDelete(Of T As IName)(nav As INavigationManager, context As NavigationContext, item As T, deleteItemTaskFactory As Func(Of T, Task), Optional itemTypeName As String = "Item")
        ' A single item is wrapped in one-element arrays, so Items has exactly one entry.
        Dim deleteCtx As New DeleteContext({item.Name}, {item}, Function(_item) deleteItemTaskFactory(DirectCast(_item, T)), itemTypeName)
        nav.Navigate(Of DeletePageViewModel, DeleteContext)(context, deleteCtx)
    End Sub

    ''' <summary>
    ''' Helper Method for Navigating with a Context of Delete an Item with a specified ItemName
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateDelete(Of T)(nav As INavigationManager, context As NavigationContext, item As T, deleteItemTaskFactory As Func(Of T, Task), itemName As String, Optional itemTypeName As String = "Item")
        ' T has no IName constraint, so the caller supplies the name. The lambda ignores its
        ' argument and passes the captured item, which is the only entry in Items.
        Dim deleteCtx As New DeleteContext({itemName}, {item}, Function(_item) deleteItemTaskFactory(item), itemTypeName)
        nav.Navigate(Of DeletePageViewModel, DeleteContext)(context, deleteCtx)
    End Sub

    ''' <summary>
    ''' Helper Method for Navigating with a Context of Delete a collection of Items
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub NavigateDelete(nav As INavigationManager, context As NavigationContext, items As IEnumerable(Of IName), deleteAllItemsTaskFactory As Func(Of Task), Optional itemTypeName As String = "Item")
        ' Delete-all mode. The names are only for display, and items may be empty because this
        ' constructor does not check them.
        Dim deleteCtx As New DeleteContext(items.Select(Of String)(Function(x) x.Name), deleteAllItemsTaskFactory, itemTypeName)
        nav.Navigate(Of DeletePageViewModel, DeleteContext)(context, deleteCtx)
    End Sub

    ''' <summary>
    ''' Helper Method for Navigating with a Context of Delete a collection of Items
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function NavigateDeleteAsync(nav As INavigationManager, context As NavigationContext, items As IEnumerable(Of IName), deleteAllItemsTaskFactory As Func(Of Task), Optional itemTypeName As String = "Item") As Task
        Dim deleteCtx As New DeleteContext(items.Select(Of String)(Function(x) x.Name), deleteAllItemsTaskFactory, itemTypeName)
        ' Unlike the other overloads, this goes through NavigateWithResultAsync with a Boolean
        ' result type. The caller gets a Task to await.
        Return nav.NavigateWithResultAsync(Of DeletePageViewModel, DeleteContext, Boolean)(context, deleteCtx)
    End Function

End Module
End Namespace
