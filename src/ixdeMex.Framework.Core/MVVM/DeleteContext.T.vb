Imports System.Collections.Generic
Imports System.Threading.Tasks

Namespace MVVM
Friend Class DeleteContext(Of T As IName)
    Inherits DeleteContext

    Public Sub New(items As IEnumerable(Of T), deleteItemTaskFactory As Func(Of T, Task), itemTypeName As String)
        MyBase.New(items.Select(Function(x) x.Name), items.Cast(Of Object), Function(x) deleteItemTaskFactory(DirectCast(x, T)), itemTypeName)
    End Sub

    ''' <summary>
    ''' The base holds the items as a List(Of Object); each is cast back to T.
    ''' </summary>
    Public Overloads ReadOnly Property Items As IEnumerable(Of T)
        Get
            Return MyBase.Items.Cast(Of T)()
        End Get
    End Property

    Public Overloads ReadOnly Property TaskFactory As Func(Of T, Task)
        Get
            ' The base factory is read on each call to the returned function, not when this
            ' property is read.
            Return Function(x) MyBase.DeleteItemTaskFactory(x)
        End Get
    End Property
End Class
End Namespace
