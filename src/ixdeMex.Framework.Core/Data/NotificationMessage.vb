' Holds a user-facing notification made of message text, a severity type and optional detail text.
' It can be built from plain text, with Error as the default type, or from an exception. An
' exception supplies its own message, and its details are built by walking the InnerException
' chain.
Imports System
Imports System.ComponentModel

Namespace Data

''' <summary>
''' Message notifications for NotificationBar
''' </summary>
Public Class NotificationMessage

#Region " Constructors "

    ''' <summary>
    ''' The exception's own message goes into Message, so the details built for it open with source
    ''' and target site rather than repeating that text.
    ''' </summary>
    Public Sub New(ex As Exception)
        Me.New(ex.Message,
               NotificationMessageType.Error,
               GetExceptionDetails(ex))
    End Sub

    Public Sub New(message As String,
                   Optional type As NotificationMessageType = NotificationMessageType.Error,
                   Optional details As String = Nothing)

        '' root exception
        _Message = message
        _Type = type

        ' exception reporting
        _Details = details

    End Sub

#End Region

#Region " Public Properties "

    Private _Message As String
    Public ReadOnly Property Message As String
        Get
            Return _Message
        End Get
    End Property

    Private _Details As String
    Public ReadOnly Property Details As String
        Get
            Return _Details
        End Get
    End Property

    Private _Type As NotificationMessageType
    Public ReadOnly Property Type As NotificationMessageType
        Get
            Return _Type
        End Get
    End Property

#End Region

#Region " Overrides "

    ''' <summary>
    ''' Gives only the message text, so displaying the object shows the message without its type or
    ''' details.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Message
    End Function

#End Region

#Region " Methods "

    Private Shared Function GetExceptionDetails(ex As Exception) As String

        ' The outermost level leaves out its message, which Message already holds. vbCrLf
        ' separates the source line from the stack trace and ends the block, so each inner level
        ' starts on a new line.
        Dim details As String = String.Format("Source: {0}, Target Site: {1}{2}{3}{4}",
                                              ex.Source,
                                              ex.TargetSite,
                                              vbCrLf,
                                              ex.StackTrace,
                                              vbCrLf)

        ' Each pass steps one level inward, then appends that level's message, source, target site
        ' and stack trace; an exception with no inner one gets only the opening block.
        While ex.InnerException IsNot Nothing
            ex = ex.InnerException
            details &= String.Format("{0}{1}Source: {2}, Target Site: {3}{4}{5}{6}",
                                     ex.Message,
                                     vbCrLf,
                                     ex.Source,
                                     ex.TargetSite,
                                     vbCrLf,
                                     ex.StackTrace,
                                     vbCrLf)
        End While

        Return details

    End Function

#End Region

End Class

End Namespace
