' Classifies a notification message as general, success, warning or error.
Namespace Data

    Public Enum NotificationMessageType

        General
        Success
        Warning
        [Error]

    End Enum

End Namespace
