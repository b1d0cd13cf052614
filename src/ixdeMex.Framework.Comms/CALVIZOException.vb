Imports System

Public Class CALVIZOException
Private _Message As String
Private _StackTrace As String
Private _InnerException As CALVIZOException
Private _ExceptionType As String

Public Sub New()
	'empty call for serialization
End Sub

      ''' <summary>
      ''' Construct an CALVIZOException object
      ''' </summary>
      ''' <param name="exceptionToBuildFrom">The exception used to build the serializable CALVIZOException</param>
      ''' <remarks>
      ''' This is not a lazy developer... This is a result of .Net objects not being serialize/deserialize compatible.  For example,
      ''' ArgumentException puts duplicated entries in its _paramName anmd _message objects after
      ''' being serialized and deserialized into blank, but equal objects.
      ''' Since XML serialization requires a default constructor, these blank entries show up, and
      ''' pollute properties that are otherwise blank.
      ''' Long story short, this class does not automatically convert a normal Exception to a serializable CALVIZOException object,
      ''' because code does not want to catch and report on cloned parameter text in the exceptions....
      ''' </remarks>
      Public Sub New(ByVal exceptionToBuildFrom As Exception)
          If (exceptionToBuildFrom IsNot Nothing) Then
              Me.Message = exceptionToBuildFrom.Message
              Me.StackTrace = exceptionToBuildFrom.StackTrace
              Me.ExceptionType = exceptionToBuildFrom.GetType().FullName
              If (exceptionToBuildFrom.InnerException IsNot Nothing) Then InnerException = New CALVIZOException(exceptionToBuildFrom.InnerException)
          End If
      End Sub

      ''' <summary>
      ''' Translate an inbound CALVIZOException to a proper Exception object to Throw
      ''' </summary>
      ''' <returns>CALVIZOException converted to an Exception object</returns>
      ''' <remarks>Attempt to use the native Exception type if available; Supports inner exceptions.</remarks>
      Public Function ToException() As Exception
          Try
              If Not String.IsNullOrEmpty(ExceptionType) AndAlso Not Nothing Is System.Type.GetType(ExceptionType) Then
                  If Me.InnerException Is Nothing Then
                      Return CType(Activator.CreateInstance(Type.GetType(ExceptionType), New Object() {Message}), Exception)
                  Else
                      Dim inner As Exception = CType(Activator.CreateInstance(Type.GetType(InnerException.ExceptionType), New Object() {InnerException.Message}), Exception)
                      Return CType(Activator.CreateInstance(Type.GetType(ExceptionType), New Object() {Message, inner}), Exception)
                  End If
              End If
          Catch

          End Try

          If (Me.InnerException Is Nothing) Then
              Return New Exception(Message)
          Else
              Return New Exception(Message, New Exception(InnerException.Message))
          End If
      End Function

Public Property Message () As String
	Get
		Return _Message
	End Get
	Set(ByVal value As String)
		_Message = value
	End Set
End Property


Public Property StackTrace() As String
	Get
		Return _StackTrace
	End Get
	Set(ByVal value As String)
		_StackTrace = value
	End Set
End Property		

Public Property InnerException() As CALVIZOException
	Get
		Return _InnerException
	End Get
	Set(ByVal value As CALVIZOException)
		_InnerException = value
	End Set
End Property		

Public Property ExceptionType() As String
	Get
		Return _ExceptionType
	End Get
	Set(ByVal value As String)
		_ExceptionType = value
	End Set
End Property


End Class
