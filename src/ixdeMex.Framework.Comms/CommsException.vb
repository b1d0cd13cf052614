''' <summary>
''' Holds an exception's message, stack trace, assembly-qualified type name and inner-exception
''' chain as plain settable properties, with a parameterless constructor, so it can be filled from
''' property values. The copy constructor captures a live exception recursively, one CommsException
''' per level of the chain. ToException goes the other way. It resolves the stored type name and
''' builds an instance through reflection, rebuilding at most one inner level. If the type can't be
''' resolved or a suitable constructor is missing, it falls back to a plain Exception carrying the
''' same message text, and, when there is an inner exception, the inner message as well.
''' </summary>
Public Class CommsException

    ' ******************************************************************************************************************************************************
    ' ** CONSTRUCTORS
    ' ******************************************************************************************************************************************************
    Public Sub New()

    End Sub
    Public Sub New(source As Exception)
        Message = source.Message
        StackTrace = source.StackTrace
        ExceptionType = source.GetType.AssemblyQualifiedName

        If source.InnerException IsNot Nothing Then
            InnerException = New CommsException(source.InnerException)
        End If
    End Sub


    ' ******************************************************************************************************************************************************
    ' ** PROPERTIES
    ' ******************************************************************************************************************************************************
    Public Property Message As String
    Public Property StackTrace As String
    Public Property InnerException As CommsException
    Public Property ExceptionType As String


    ' ******************************************************************************************************************************************************
    ' ** PUBLIC METHODS
    ' ******************************************************************************************************************************************************
    Public Overridable Function ToException() As Exception
        Try

            Dim eType = Type.GetType(ExceptionType)

            If eType IsNot Nothing Then
                If InnerException Is Nothing Then

                    If eType.GetConstructor({GetType(String)}) IsNot Nothing Then
                        Return CType(Activator.CreateInstance(eType, Message), Exception)
                    ElseIf eType.GetConstructor({}) IsNot Nothing Then
                        Return CType(Activator.CreateInstance(eType), Exception)
                    End If
                Else
                    Dim inner = CType(Activator.CreateInstance(Type.GetType(Me.InnerException.ExceptionType), Me.InnerException.Message), Exception)
                    Return CType(Activator.CreateInstance(Type.GetType(ExceptionType), Message, inner), Exception)
                End If
            End If
        Catch ex As Exception
            'Throw away any lingering exceptions. Fallback to using base exception class
        End Try


        If InnerException Is Nothing Then
            Return New Exception(Message)
        Else
            Return New Exception(Message, New Exception(Me.InnerException.Message))
        End If
    End Function
End Class
