Imports ixdeMex.Framework.Core
Namespace Global.System.Reactive

    ''' <summary>
    ''' provides instances of specialized schedulers
    ''' </summary>
    Public Interface ISchedulerProvider

        ''' <summary>
        ''' selects an <see cref="IScheduler" /> required to be represented by <see cref="SynchronizationContext" />.
        ''' </summary>
        ''' <value>
        ''' The main thread.
        ''' </value>
        ReadOnly Property MainThread As Concurrency.IScheduler

        ''' <summary>
        ''' selects an <see cref="IScheduler" /> instance to be used for executing potentially long running work. 
        ''' </summary>
        ''' <value>
        ''' The background.
        ''' </value>
        ReadOnly Property Background As Concurrency.IScheduler

    End Interface

End Namespace
