Imports System
Imports Microsoft.VisualBasic

Namespace MVVM

    ''' <summary>
    ''' represents a result state of a completed command
    ''' </summary>
    Public Enum CommandResultState
        ''' <summary>
        ''' command completed 
        ''' </summary>
        Completed

        ''' <summary>
        ''' command completed with an error
        ''' </summary>
        [Error]

        ''' <summary>
        ''' command cancelled
        ''' </summary>
        Cancelled
    End Enum

End Namespace
