' Extension methods that set or clear a NotificationMessage variable in place. Because prop is
' ByRef, each call replaces the caller's reference and leaves the old message object unchanged.
Imports System.Runtime.CompilerServices

Namespace Data
Public Module NotificationMessageExtensions

    <Extension>
    Public Sub Display(ByRef prop As NotificationMessage,  message As String,  Optional type As NotificationMessageType = NotificationMessageType.Error)
        ' If type is omitted, it defaults to Error.
        prop = New NotificationMessage(message, type)
    End Sub


    <Extension>
    Public Sub Display(ByRef prop As NotificationMessage,  ex As Exception)
        ' Only the exception's Message is kept, and the type is always Error.
        prop = New NotificationMessage(ex.Message, NotificationMessageType.Error)
    End Sub


    <Extension>
    Public Sub Clear(ByRef prop As NotificationMessage)
        prop = Nothing
    End Sub
End Module
End Namespace
