' Progress state shared across the program: busy, cancelled and indeterminate flags, a message
' with details, a percentage, and Reset to restore the state.
Imports System
Imports Microsoft.VisualBasic

Namespace Services

    ''' <summary>
    ''' represents a singletone progress service
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface IProgressService

        Property IsBusy As Boolean

        Property IsCancelled As Boolean

        Property IsIndeterminate As Boolean

        Property Message As String

        Property Details As String

        Property Percent As Double


        Sub Reset()

    End Interface

End Namespace
