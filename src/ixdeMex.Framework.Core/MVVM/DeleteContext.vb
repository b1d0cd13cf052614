' Carries what a delete confirmation needs: the names to show, plus either the items with a
' per-item delete task factory or one delete-all task factory. The extension methods in this
' document build it and pass it when navigating to DeletePageViewModel, and IsDeleteAll tells a
' reader which of the two factory properties is set.
Namespace MVVM
Friend Class DeleteContext

    Private _DisplayNames As List(Of String)
    Private _Items As List(Of Object)
    Private _DeleteItemTaskFactory As Func(Of Object, Task)
    Private _DeleteAllItemsTaskFactory As Func(Of Task)
    Private _ItemTypeName As String
    Private _IsDeleteAll As Boolean


    ''' <summary>
    ''' Per-item mode: items must hold at least one element and the factory must be set, but display
    ''' names are not checked against items, so the two lists can differ in length.
    ''' </summary>
    Public Sub New(displayNames As IEnumerable(Of String), items As IEnumerable(Of Object), deleteItemTaskFactory As Func(Of Object, Task), itemTypeName As String)
        If items Is Nothing OrElse items.Count = 0 Then
            Throw New ArgumentException("cannot be null or empty", "items")
        End If
        If deleteItemTaskFactory Is Nothing Then
            Throw New ArgumentNullException("deleteItemTaskFactory")
        End If

        ' ToList copies both sequences into new lists, so later changes to the caller's
        ' collections do not show up here.
        _DisplayNames = displayNames.ToList
        _Items = items.ToList
        _DeleteItemTaskFactory = deleteItemTaskFactory
        _ItemTypeName = itemTypeName

        _IsDeleteAll = False
    End Sub

    ''' <summary>
    ''' Delete-all mode: Items and DeleteItemTaskFactory stay Nothing, so readers must check
    ''' IsDeleteAll before using either of them.
    ''' </summary>
    Public Sub New(displayNames As IEnumerable(Of String), deleteAllItemsTaskFactory As Func(Of Task), itemTypeName As String)
        If deleteAllItemsTaskFactory Is Nothing Then
            Throw New ArgumentNullException("deleteAllItemsTaskFactory")
        End If

        _DisplayNames = displayNames.ToList
        _DeleteAllItemsTaskFactory = deleteAllItemsTaskFactory
        _ItemTypeName = itemTypeName

        _IsDeleteAll = True
    End Sub

    Public ReadOnly Property DisplayNames As List(Of String)
        Get
            Return _DisplayNames
        End Get
    End Property

    Public ReadOnly Property Items As List(Of Object)
        Get
            Return _Items
        End Get
    End Property

    Public ReadOnly Property DeleteItemTaskFactory As Func(Of Object, Task)
        Get
            Return _DeleteItemTaskFactory
        End Get
    End Property

    Public ReadOnly Property DeleteAllItemsTaskFactory As Func(Of Task)
        Get
            Return _DeleteAllItemsTaskFactory
        End Get
    End Property

    Public ReadOnly Property ItemTypeName As String
        Get
            Return _ItemTypeName
        End Get
    End Property

    Public ReadOnly Property IsDeleteAll As Boolean
        Get
            Return _IsDeleteAll
        End Get
    End Property

End Class
End Namespace
