''' <summary>
''' Holds one integer timeout value, set through the property or the second constructor; the
''' parameterless constructor leaves it at zero.
''' </summary>
Public Class CALVIZOCustomTimeout
  Private _CustomTimeout As Integer
  Public Property CustomTimeout() As Integer
    Get
      Return _CustomTimeout
    End Get
    Set(ByVal Value As Integer)
      _CustomTimeout = Value
    End Set
  End Property

  Public Sub New()
  End Sub

  Public Sub New(timeout As Integer)
    Me.CustomTimeout = timeout
  End Sub
End Class
