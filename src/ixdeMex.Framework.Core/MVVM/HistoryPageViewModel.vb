' Gives a typed view of a history page: History and Current shadow the untyped base members and
' cast to T. Any stored entry that is not a T therefore fails with a cast exception when it is
' read.
Imports ixdeMex.Framework.Core.Navigation

Namespace MVVM

    Public Class HistoryPageViewModel(Of T) : Inherits HistoryPageViewModel

        Public Sub New(context As NavigationContext)
            MyBase.New(context)
        End Sub

        Public Shadows ReadOnly Property History As IEnumerable(Of T)
            Get
                Return MyBase.History.Cast(Of T)
            End Get
        End Property
        Public Shadows Property Current As T
            Get
                Return DirectCast(MyBase.Current, T)
            End Get
            Protected Set(value As T)
                MyBase.Current = value
            End Set
        End Property

    End Class

End Namespace
