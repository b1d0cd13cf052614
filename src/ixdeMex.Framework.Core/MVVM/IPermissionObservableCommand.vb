Namespace MVVM

    ''' <summary>
    ''' represents a command that is enabled only while the user has the permission it requires
    ''' </summary>
    Public Interface IPermissionObservableCommand
        Inherits IObservableCommand

        ReadOnly Property HasAccess As Boolean

        ReadOnly Property Message As String

    End Interface

    Public Interface IPermissionObservableCommand(Of TParameter)
        Inherits IPermissionObservableCommand,
                 IObservableCommand(Of TParameter)

    End Interface

End Namespace
