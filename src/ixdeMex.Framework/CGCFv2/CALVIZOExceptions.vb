' Defines types used around remote calls: a per-call timeout marker, a property-only copy of an
' exception, a response wrapper and four Exception subclasses. The client's call routine reads a
' CALVIZOCustomTimeout parameter as its wait limit in milliseconds instead of sending it, and its
' parameter deserializer throws CALVIZODataException for an unexpected type. The other exception
' classes only pass a message to Exception.
Option Explicit On

Namespace CGCFv2
    Public Class CALVIZOCustomTimeout
        Public Property CustomTimeout As Integer

        ''' <summary>
        ''' XmlSerializer needs a public parameterless constructor; callers can then set
        ''' CustomTimeout, as Ping does with 10000 ms.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(NewTimeout As Integer)
            CustomTimeout = NewTimeout
        End Sub
    End Class

    Public Class CALVIZOException

        Public Property Message As String
        Public Property StackTrace As String
        Public Property InnerException As CALVIZOException
        Public Property ExceptionType As String

        Public Sub New()
            'Nada
        End Sub

        ''' <summary>
        ''' Copies the message, stack trace and full type name, then recurses through InnerException
        ''' so the whole chain survives as plain properties; a Nothing argument leaves every
        ''' property Nothing.
        ''' </summary>
        Public Sub New(ExceptionToBuildFrom As Exception)
            If ExceptionToBuildFrom IsNot Nothing Then
                Message = ExceptionToBuildFrom.Message
                StackTrace = ExceptionToBuildFrom.StackTrace
                ExceptionType = ExceptionToBuildFrom.GetType.FullName

                If ExceptionToBuildFrom.InnerException IsNot Nothing Then
                    InnerException = New CALVIZOException(ExceptionToBuildFrom.InnerException)
                End If
            End If
        End Sub
    End Class

    Public Class CALVIZOTimeoutException
        Inherits Exception

        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    Public Class CALVIZODataException
        Inherits Exception

        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    Public Class CALVIZOGeneralException
        Inherits Exception

        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    Public Class CALVIZOConfigurationException
        Inherits Exception

        Public Sub New(Message As String)
            MyBase.New(Message)
        End Sub
    End Class

    Public Class CALVIZOResponseObject(Of ResponseType)
        Public Property Response As ResponseType
        Public Property Ex As CALVIZOException

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Only Ex is filled, so a failure shows as Ex being set while Response stays at its
        ''' default.
        ''' </summary>
        Public Sub New(ExceptionToBuildFrom As Exception)
            Ex = New CALVIZOException(ExceptionToBuildFrom)
        End Sub

        Public Sub New(NewResponse As ResponseType)
            Response = NewResponse
        End Sub
    End Class

    Public Class CALVIZOResponseObject 'required because serialization breaks with object when nothing is passed in as an object
        Inherits CALVIZOResponseObject(Of Object)

        Public Sub New()
        End Sub

        Public Sub New(ExceptionToBuildFrom As Exception)
            Ex = New CALVIZOException(ExceptionToBuildFrom)
        End Sub
    End Class

End Namespace
