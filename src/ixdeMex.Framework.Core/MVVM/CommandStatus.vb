Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents command status
    ''' </summary>
    Public Enum CommandStatus
        '// Summary:
        '//     The command is not executing and can be cancelled.
        Idle
        '// Summary:
        '//     The command is executing.
        Executing
        '// Summary:
        '//     The command is cancelling pending execution.
        Canceled
        '// Summary:
        '//     The command failed.
        Faulted
        '// Summary:
        '//     The command has completed.
        Completed
    End Enum

End Namespace
