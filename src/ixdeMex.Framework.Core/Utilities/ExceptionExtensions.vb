' Joins the messages of an exception and its inner exceptions, outermost first, with the given
' separator.
Imports System.Runtime.CompilerServices

Namespace Utilities
    Public Module ExceptionExtensions
        <Extension>
        Public Function UnWrap(target As Exception, Optional separator As String = vbCrLf) As String
            Dim messages As New List(Of String)

            ' The walk stops at the first exception whose message is empty, so deeper inner
            ' messages are left out.
            While target IsNot Nothing AndAlso Not String.IsNullOrEmpty(target.Message)
                messages.Add(target.Message)
                target = target.InnerException
            End While

            Return String.Join(separator, messages)
        End Function
    End Module
End Namespace
