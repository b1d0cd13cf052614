Namespace CALVIZO
''' <summary>
''' A small container class to allow users to specify and communicate custom timeouts with the CALVIZO server on the fly
''' </summary>
    Public Class CALVIZOCustomTimeout
        ''' <summary>
        ''' The timeout in milliseconds to set for the next sent function
        ''' </summary>
        ''' <remarks></remarks>
        Public Property CustomTimeout As Integer
    End Class
End Namespace
