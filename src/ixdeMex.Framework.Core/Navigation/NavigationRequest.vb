Imports System.Threading.Tasks

Namespace Navigation

    ''' <summary>
    ''' A request to navigate to a page of type Target with Parameter, within Context. The
    ''' handler that shows the page sets TargetInstance to it.
    ''' </summary>
    Public Class NavigationRequest

        Private ReadOnly _TargetInstanceSource As New TaskCompletionSource(Of Object)

        Public Sub New(source As Object, target As Type, parameter As Object, context As NavigationContext)
            If target Is Nothing Then Throw New ArgumentNullException(NameOf(target))
            Me.Source = source
            Me.Target = target
            Me.Parameter = parameter
            Me.Context = context
        End Sub

        Public Shared Function Create(context As NavigationContext, source As Object, target As Type, parameter As Object) As NavigationRequest
            Return New NavigationRequest(source, target, parameter, context)
        End Function

        Public ReadOnly Property Source As Object
        Public ReadOnly Property Target As Type
        Public ReadOnly Property Parameter As Object
        Public ReadOnly Property Context As NavigationContext

        Private _TargetInstance As Object
        Public Property TargetInstance As Object
            Get
                Return _TargetInstance
            End Get
            Set(value As Object)
                _TargetInstance = value
                If value IsNot Nothing Then _TargetInstanceSource.TrySetResult(value)
            End Set
        End Property

        ''' <summary>
        ''' Completes with the first instance set as TargetInstance.
        ''' </summary>
        Friend ReadOnly Property WhenTargetInstanceSet As Task(Of Object)
            Get
                Return _TargetInstanceSource.Task
            End Get
        End Property

        ''' <summary>
        ''' The arguments for the target's OnNavigate: none without a parameter, the items of an
        ''' Object() parameter, else the parameter alone.
        ''' </summary>
        Friend Function GetParameters() As Object()
            If Parameter Is Nothing Then Return New Object() {}
            If TypeOf Parameter Is Object() Then Return DirectCast(Parameter, Object())
            Return New Object() {Parameter}
        End Function

        ''' <summary>
        ''' Makes instance the target of this request and navigates it with the parameter.
        ''' </summary>
        Public Function NavigateToAsync(instance As Object) As Task
            TargetInstance = instance
            Return New NavigationRouter().RouteAsync(instance, GetParameters())
        End Function

    End Class

End Namespace

Namespace Navigation

    Public Module NavigationRequestExtensions

        ''' <summary>
        ''' The target instance of each request, created from its Target type (parameterless
        ''' constructor) when no handler has set one yet.
        ''' </summary>
        <System.Runtime.CompilerServices.Extension>
        Public Function GetTargetInstance(Of T)(source As IObservable(Of NavigationRequest)) As IObservable(Of T)
            Return System.Reactive.Linq.Observable.Select(source, Function(request)
                                                                      If request.TargetInstance Is Nothing Then request.TargetInstance = Activator.CreateInstance(request.Target)
                                                                      Return DirectCast(request.TargetInstance, T)
                                                                  End Function)
        End Function

    End Module

End Namespace
