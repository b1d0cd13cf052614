   ''' <summary>Basic return object for static members of the client interface</summary>
Public Class CALVIZOResponseObject(Of ResponseType)
	Private _Response As ResponseType
	Private _Ex As CALVIZOException

       ''' <summary>Basic constructor</summary>
       Public Sub New()
       End Sub

       ''' <summary>Handles setting the Ex value for this response</summary>
       ''' <param name="ex"></param>
       ''' <remarks></remarks>
       Public Sub New(ex As Exception)
           Me.Ex = New CALVIZOException(ex)
       End Sub

       ''' <summary>Property accessor to put the general response value in the response object</summary>
       Public Sub New(ByVal response As ResponseType)
           Me.Response = response
       End Sub

	Public Property Response() As ResponseType
		Get
			Return _Response
		End Get
		Set(ByVal value As ResponseType)
			_Response = value
		End Set
	End Property		
	
	Public Property Ex() As CALVIZOException
		Get
			Return _Ex
		End Get
		Set(ByVal value As CALVIZOException)
			_Ex = value
		End Set
	End Property
End Class

   ''' <summary>Response object for function calls without a return value</summary>
   Public Class CALVIZOResponseObject
       Inherits CALVIZOResponseObject(Of Object)
       Private Shared _Empty As New CALVIZOResponseObject
       Public Shared ReadOnly Property Empty As CALVIZOResponseObject
           Get
               Return _Empty
           End Get
       End Property

       ''' <summary>Basic constructor</summary>
       Public Sub New()
           MyBase.New()
       End Sub

       ''' <summary>Constructor that handles setting the Ex value for this response</summary>
       ''' <param name="ex">The exception to be transmitted to the client</param>
       Public Sub New(ex As Exception)
           MyBase.new(ex)
       End Sub

   End Class
