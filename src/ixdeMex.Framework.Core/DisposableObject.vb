''' <summary>
''' Base class implementing the disposable pattern, raising events before and after disposal.
''' </summary>
Public MustInherit Class DisposableObject
    Implements System.IDisposable

#Region " Constructor "
    Protected Sub New()
    End Sub
#End Region

#Region " Events "
    Public Event Disposing As EventHandler(Of DisposingEventArgs)
    Public Event Disposed As EventHandler(Of EventArgs)
#End Region

#Region " Public Properties "
    Private _IsDisposed As Boolean
    Public ReadOnly Property IsDisposed As Boolean
        Get
            Return Me._IsDisposed
        End Get
    End Property
#End Region

#Region " IDisposable "
    Protected MustOverride Sub Dispose(disposing As Boolean)

    Public Sub Dispose() Implements System.IDisposable.Dispose
        CheckAndDispose(True)
    End Sub

    Private Sub CheckAndDispose(isDisposing As Boolean)
        ' Guards against a second call, so events and cleanup run only once.
        If Not Me.IsDisposed Then
            ' Raised before cleanup so handlers still see a live object. During finalization it
            ' reports False.
            RaiseEvent Disposing(Me, New DisposingEventArgs(isDisposing))
            Dispose(isDisposing)
            ' After explicit cleanup the finalizer would only repeat this work, so it is
            ' suppressed.
            GC.SuppressFinalize(Me)
            ' If the override throws, this flag stays unset and finalization is not suppressed.
            Me._IsDisposed = True
            RaiseEvent Disposed(Me, EventArgs.Empty)
        End If
    End Sub

    Protected Overrides Sub Finalize()
        Try
            ' Runs on the finalizer thread with False, so overrides must then touch only unmanaged
            ' state.
            CheckAndDispose(False)
        Finally
            MyBase.Finalize()
        End Try
    End Sub
#End Region

End Class

''' <summary>
''' Arguments of the event raised before an object is disposed.
''' </summary>
Public Class DisposingEventArgs
    Inherits EventArgs

    Public Sub New(disposing As Boolean)
        Me._Disposing = disposing
    End Sub

    Private _Disposing As Boolean
    Public ReadOnly Property Disposing As Boolean
        Get
            Return Me._Disposing
        End Get
    End Property

End Class

''' <summary>
''' Represents using the disposable pattern for classes that do not derive from DisposableObject
''' </summary>
Public Module Disposer

    ''' <summary>
    ''' Wrap the call to the IDisposable.Dispose method with a Try/Catch.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub SafeDispose(Of T As Class)(ByRef resource As T)
        ' Call the method only if the object is not nothing.
        If resource IsNot Nothing Then
            ' Cast the object to an IDisposable object.
            Dim disposableResource As System.IDisposable = TryCast(resource, System.IDisposable)

            ' Non-disposable objects are left alone, yet the caller's variable is still set to
            ' Nothing below.
            If disposableResource IsNot Nothing Then
                ' Any exception from Dispose is swallowed.
                Try
                    ' Call Dispose().
                    disposableResource.Dispose()
                Catch

                End Try
            End If
            ' One way or the other, we are setting 
            ' the object reference to Nothing.
            resource = Nothing
        End If
    End Sub

End Module
