Imports System

''' <summary>
''' Carries only a message string, which the constructor passes unchanged to the base Exception.
''' </summary>
Public Class CALVIZOTimeoutException
  Inherits Exception

  Public Sub New(ByVal Message As String)
    MyBase.New(Message)
  End Sub

End Class
