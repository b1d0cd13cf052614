Namespace Core.Events
    ''' <summary>
    ''' Facade to Dipatch an <see cref="System.Delegate"/> with parameters.
    ''' </summary>
    Public Interface IDispatcherFacade
        ''' <summary>
        ''' Executes the given delegate according to the ThreadOption.
        ''' </summary>
        ''' <param name="method">The delegate to execute.</param>
        ''' <param name="arg">The arguments of the execution </param>
        Sub BeginInvoke(ByVal method As [Delegate], ByVal arg As Object)
    End Interface
End Namespace
