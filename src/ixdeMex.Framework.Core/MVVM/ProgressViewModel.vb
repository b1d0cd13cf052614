' Exposes busy, indeterminate and percentage state for a progress display and accepts progress as
' either a ProgressPercent or a plain Double. It starts indeterminate and not busy. The first
' report switches it to determinate and busy, and only Reset or the public setters turn that back.
Imports ixdeMex.Framework.Core.Data

Namespace MVVM

    Public Class ProgressViewModel : Inherits NotificationObject _
                                  : Implements IProgress(Of ProgressPercent), IProgress(Of Double)

        Private _IsIndeterminate As Boolean = True
        Public Property IsIndeterminate As Boolean
            Get
                Return _IsIndeterminate
            End Get
            Set(ByVal value As Boolean)
                Me.SetValue(_IsIndeterminate, value, Nothing, "IsIndeterminate", False)
            End Set
        End Property

        Private _IsBusy As Boolean
        Public Property IsBusy As Boolean
            Get
                Return _IsBusy
            End Get
            Set(ByVal value As Boolean)
                Me.SetValue(_IsBusy, value, Nothing, "IsBusy", False)
            End Set
        End Property

        Private _Percent As Double
        Public Property Percent As Double
            Get
                Return _Percent
            End Get
            Set(ByVal value As Double)
                Me.SetValue(_Percent, value, Nothing, "Percent", False)
            End Set
        End Property

        Public Sub Reset()
            IsIndeterminate = True
            IsBusy = False
            Percent = 0
        End Sub

        Public Sub Report(value As ProgressPercent) Implements IProgress(Of ProgressPercent).Report
            IsIndeterminate = False
            IsBusy = True
            ' Percent is taken as given, with no scaling or clamping, as in the Double overload.
            Percent = value.Percent
        End Sub

        Public Sub Report(value As Double) Implements IProgress(Of Double).Report
            IsIndeterminate = False
            IsBusy = True
            Percent = value
        End Sub

        ''' <summary>
        ''' Copies this instance's state onto other, not the reverse; each assignment goes through
        ''' other's setters, so its change notifications can fire.
        ''' </summary>
        Public Sub SyncProperties(ByVal other As ProgressViewModel)
            other.IsIndeterminate = IsIndeterminate
            other.IsBusy = IsBusy
            other.Percent = Percent
        End Sub

    End Class

End Namespace
