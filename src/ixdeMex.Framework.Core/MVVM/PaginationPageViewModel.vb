' Holds one entry of a pagination control: a display label, the page number it leads to, whether
' it is the current page, and a command to view it.
Namespace MVVM

    Public Class PaginationPageViewModel : Inherits NotificationObject

        Private _ViewCommand As IObservableCommand

        ''' <summary>
        ''' All values are fixed here and exposed through read-only properties, so no change
        ''' notification is raised for them.
        ''' </summary>
        Public Sub New(ByVal label As String, ByVal pageNumber As Integer, ByVal isCurrent As Boolean)
            _Label = label
            _PageNumber = pageNumber
            _IsCurrent = isCurrent
            ' Created with no arguments; nothing in this class reacts to the command's execution.
            _ViewCommand = ObservableCommand.Create()
        End Sub

#Region "Properties"

        Public ReadOnly Property ViewCommand As IObservableCommand
            Get
                Return _ViewCommand
            End Get
        End Property

#Region "Label"

        Private _Label As String

        Public ReadOnly Property Label As String
            Get
                Return _Label
            End Get
        End Property

#End Region

#Region "PageNumber"

        Private _PageNumber As Integer

        Public ReadOnly Property PageNumber As Integer
            Get
                Return _PageNumber
            End Get
        End Property

#End Region

#Region "IsCurrent"

        Private _IsCurrent As Boolean

        Public ReadOnly Property IsCurrent As Boolean
            Get
                Return _IsCurrent
            End Get
        End Property

#End Region

#End Region

    End Class

End Namespace
