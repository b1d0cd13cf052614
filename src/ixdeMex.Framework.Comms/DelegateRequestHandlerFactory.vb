''' <summary>
''' Implements IRequestHandlerFactory over a caller-supplied delegate. Each constructor normalises
''' its delegate to a single (Type, context) form stored in _Factory, and Create simply calls it.
''' The one-argument forms ignore the context. The object-returning form casts its result to
''' IRequestHandler on every Create call, so a wrong object type surfaces as InvalidCastException
''' there and not at construction.
''' </summary>
Public Class DelegateRequestHandlerFactory
    Implements IRequestHandlerFactory


    ' *************************************************************************************************************************************************
    ' ** CONSTRUCTORS
    ' *************************************************************************************************************************************************
#Region "CONSTRUCTORS"
    Public Sub New(factory As Func(Of Type, IRequestHandler))
        If factory Is Nothing Then Throw New ArgumentNullException("factory")

        ' Wraps the one-argument factory so the context passed to Create is dropped.
        _Factory = Function(x, y) factory(x)
    End Sub
    Public Sub New(factory As Func(Of Type, Object, IRequestHandler))
        If factory Is Nothing Then Throw New ArgumentNullException("factory")

        _Factory = factory
    End Sub
    Public Sub New(factory As Func(Of Type, Object))
        ' DirectCast fails only when Create runs, for example if the delegate returns an object
        ' that does not implement IRequestHandler.
        _Factory = Function(x, y) DirectCast(factory(x), IRequestHandler)
    End Sub
#End Region


    ' *************************************************************************************************************************************************
    ' ** PUBLIC METHODS
    ' *************************************************************************************************************************************************
#Region "PUBLIC METHODS"
    Private ReadOnly _Factory As Func(Of Type, Object, IRequestHandler)
    Public Function Create(handlerType As Type, context As Object) As Framework.Comms.IRequestHandler Implements IRequestHandlerFactory.Create
        Return _Factory(handlerType, context)
    End Function
#End Region


End Class
