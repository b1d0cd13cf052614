' Provides the launcher's two Rx schedulers through ISchedulerProvider: one on the WPF application
' dispatcher for UI-thread work, and the shared task pool for background work.
Imports System.Reactive.Concurrency
Imports System.Windows
Imports ixdeMex.Launcher.Services

Namespace ixdeMex.Launcher.Desktop
Public Class SchedulerProvider
    Implements ISchedulerProvider

#Region "Fields"

    ''' <summary>
    ''' The Dispatcher is captured when the field is initialized, so a WPF Application must already
    ''' exist when this provider is constructed.
    ''' </summary>
    Private _MainThread As IScheduler = New DispatcherScheduler(Application.Current.Dispatcher)
    Private _Background As IScheduler = TaskPoolScheduler.Default

#End Region

#Region "ISchedulerProvider Implementation"

    Public ReadOnly Property MainThread As IScheduler Implements ISchedulerProvider.MainThread
        Get
            Return _MainThread
        End Get
    End Property

    Public ReadOnly Property Background As IScheduler Implements ISchedulerProvider.Background
        Get
            Return _Background
        End Get
    End Property

#End Region

End Class
End Namespace
