' Holds the inputs of an item action page: the items, a delegate that gives each item's name, a
' delegate that runs the action on one item with a cancellation token, and the title, action
' label, message and style. Items are stored as Object, and the methods in
' ItemActionPageViewModelExtensions wrap the caller's typed delegates so that they cast each item
' back to its own type.
Namespace MVVM
Friend Class ItemActionContext

    Private _Items As List(Of Object)
    Private _ItemNameGetter As Func(Of Object, String)
    Private _ItemTaskFactory As Func(Of Object, System.Threading.CancellationToken, Task)
    Private _Title As String
    Private _ActionName As String
    Private _Message As String
    Private _Style As ItemActionStyle

    ''' <summary>
    ''' Items, name getter and task factory must not be Nothing, but an empty item list is accepted,
    ''' unlike in DeleteContext. Title, actionName and message are stored unchecked.
    ''' </summary>
    Public Sub New(items As IEnumerable(Of Object), itemNameGetter As Func(Of Object, String), itemTaskFactory As Func(Of Object, System.Threading.CancellationToken, Task), title As String, actionName As String, message As String, style As ItemActionStyle)
        If items Is Nothing Then
            Throw New ArgumentNullException("items")
        End If
        If itemNameGetter Is Nothing Then
            Throw New ArgumentNullException("itemNameGetter")
        End If
        If itemTaskFactory Is Nothing Then
            Throw New ArgumentNullException("itemTaskFactory")
        End If

        ' ToList takes a snapshot, so the list keeps the order and count that items had at
        ' construction.
        _Items = items.ToList
        _ItemNameGetter = itemNameGetter
        _ItemTaskFactory = itemTaskFactory
        _Title = title
        _ActionName = actionName
        _Message = message
        _Style = style
    End Sub

    Public ReadOnly Property Items As List(Of Object)
        Get
            Return _Items
        End Get
    End Property

    Public ReadOnly Property ItemNameGetter As Func(Of Object, String)
        Get
            Return _ItemNameGetter
        End Get
    End Property

    Public ReadOnly Property ItemTaskFactory As Func(Of Object, System.Threading.CancellationToken, Task)
        Get
            Return _ItemTaskFactory
        End Get
    End Property

    Public ReadOnly Property Title As String
        Get
            Return _Title
        End Get
    End Property

    Public ReadOnly Property ActionName As String
        Get
            Return _ActionName
        End Get
    End Property

    Public ReadOnly Property Message As String
        Get
            Return _Message
        End Get
    End Property

    Public ReadOnly Property Style As ItemActionStyle
        Get
            Return _Style
        End Get
    End Property

End Class
End Namespace
