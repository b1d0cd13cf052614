Namespace CALVIZO
''' <summary>
    ''' A very simple class to handle responding to RPC calls locally.
    ''' This class is particularly required for cases where a client does not wish to return anything, however we need to respond to them about whether or not there was an exception thrown
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CALVIZOResponseObject(Of ResponseType)
        ''' <summary>
        ''' The actual response
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property Response As ResponseType

        ''' <summary>
        ''' The stack trace and any other details of the exception that prevented the true response
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property ExMessage As String

        ''' <summary>
        ''' The StackTrace for any inner exception
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property InnerExMessage As String

        ''' <summary>
        ''' Simply create a blank response object
        ''' </summary>
        ''' <remarks></remarks>
        Sub New()

        End Sub

        ''' <summary>
        ''' Will build the object out of a System.Exception
        ''' </summary>
        ''' <param name="ExToBuildFrom"></param>
        ''' <remarks></remarks>
        Sub New(ByVal ExToBuildFrom As System.Exception)
            Me.Response = Nothing
            Me.ExMessage = ExToBuildFrom.Message
            If ExToBuildFrom.InnerException IsNot Nothing Then
                Me.InnerExMessage = ExToBuildFrom.InnerException.Message
            End If
        End Sub
    End Class
End Namespace
