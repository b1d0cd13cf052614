' A radial axis whose displayed bounds come either from a user-set Bounds or from bounds picked
' automatically from the data range. Reactive subscriptions form a chain. A DataRange change
' recomputes AutoBounds. A change to Bounds or AutoBounds recomputes ActualBounds. A change to
' ActualBounds updates CurrentExtents and CalculatedIntervals, which is also refreshed when
' Intervals changes. Each step is observed on the synchronization context that is current when the
' constructor runs.
Imports System.Reactive
Imports System.Reactive.Linq
Imports System.Threading
Imports ixdeMex.Framework.Core.MVVM
Namespace Charting
    Public Class RadialAxis
        Inherits Axis
        Implements IRadialAxis

#Region "Fields"
        ''' <summary>
        ''' The scaler is shared by the automatic path and the partly fixed bounds path.
        ''' </summary>
        Private ReadOnly _AxisScale As New AxisScale
#End Region

#Region "Properties"
        ''' <summary>
        ''' Bounds starts as Invalid, so the axis follows the data until someone sets Bounds.
        ''' </summary>
        Private _Bounds As DataRange = DataRange.Invalid
        Public Property Bounds As DataRange Implements IRadialAxis.Bounds
            Get
                Return _Bounds
            End Get
            Set(value As DataRange)
                Me.SetValue(_Bounds, value, Nothing, "Bounds", False)
            End Set
        End Property

        ''' <summary>
        ''' Intervals is passed to PickBounds only when Bounds is partly set. Nothing leaves the
        ''' choice of interval count to the scaler.
        ''' </summary>
        Private _Intervals As Integer?
        Public Property Intervals As Integer?
            Get
                Return _Intervals
            End Get
            Set(value As Integer?)
                Me.SetValue(_Intervals, value, Nothing, "Intervals", False)
            End Set
        End Property

        Private _AutoBounds As AxisBounds
        Public Property AutoBounds As AxisBounds Implements IRadialAxis.AutoBounds
            Get
                Return _AutoBounds
            End Get
            Private Set(value As AxisBounds)
                Me.SetValue(_AutoBounds, value, Nothing, "AutoBounds", False)
            End Set
        End Property
#End Region

#Region "Methods"

        ''' <summary>
        ''' Compute the <see cref="AutoBounds"/>
        ''' </summary>
        Private Function ComputeAutoBounds() As AxisBounds
            ' An invalid data range yields Invalid auto bounds, which reach ActualBounds whenever
            ' neither end of Bounds is set.
            If Not Me.DataRange.IsValid Then
                Return AxisBounds.Invalid
            Else
                Return _AxisScale.PickAutoBounds(Me.DataRange, 20, True)
            End If
        End Function

        ''' <summary>
        ''' Compute the <see cref="ActualBounds"/>
        ''' </summary>
        Private Function ComputeActualBounds() As AxisBounds
            If Bounds.IsValid Then
                ' When both ends of Bounds are set, the range is always cut into ten steps and
                ' Intervals is ignored: 0 to 50 gives a step of 5.
                Return New AxisBounds(Bounds.Min, Bounds.Max, Bounds.Range / 10.0)
            Else
                Dim newMin As Double? = Nothing
                Dim newMax As Double? = Nothing
                ' A NaN end counts as unset. For example, Min 0 with Max NaN fixes the lower bound
                ' and lets PickBounds choose the upper one from DataRange.
                If Not Double.IsNaN(Bounds.Min) Then newMin = Bounds.Min
                If Not Double.IsNaN(Bounds.Max) Then newMax = Bounds.Max

                ' If both ends are NaN, the automatic bounds computed from DataRange are used
                ' unchanged.
                If Not newMin.HasValue AndAlso Not newMax.HasValue Then
                    Return AutoBounds
                Else
                    Return _AxisScale.PickBounds(Me.DataRange, newMin, newMax, Intervals, 20, True)
                End If
            End If
        End Function

        ''' <summary>
        ''' Compute the <see cref="CalculatedIntervals"/>
        ''' </summary>
        Private Function ComputeCalculatedIntervals() As AxisBounds
            ' CalculatedIntervals is a direct copy of ActualBounds.
            Return ActualBounds
        End Function

#End Region

        ''' <summary>
        ''' The order of the subscriptions follows the chain. Each handler runs on the context
        ''' captured here, not on the thread that raised the change.
        ''' </summary>
        Public Sub New()
            'AutoBounds is only changed when DataRange changes.
            Me.WhenPropertyChanged(Function(o) o.DataRange).ObserveOn(SynchronizationContext.Current).
                Subscribe(Sub() AutoBounds = ComputeAutoBounds())

            ' Bounds and AutoBounds are reduced to Unit and merged, so a change to either one
            ' triggers the same recomputation.
            Me.WhenPropertyChanged(Function(o) o.Bounds).ToUnit().
                Merge(Me.WhenPropertyChanged(Function(o) o.AutoBounds).ToUnit()).ObserveOn(SynchronizationContext.Current).
                Subscribe(Sub() ActualBounds = ComputeActualBounds())

            ' CurrentExtents is the DataRange form of whatever ActualBounds currently holds.
            Me.WhenPropertyChanged(Function(o) o.ActualBounds).ObserveOn(SynchronizationContext.Current).
                Subscribe(Sub(__) CurrentExtents = ActualBounds.ToDataRange())

            'CalculatedIntervals is changed when ActualBounds or Intervals change.
            Me.WhenPropertyChanged(Function(o) o.ActualBounds).ToUnit() _
                   .Merge(Me.WhenPropertyChanged(Function(o) o.Intervals).ToUnit()) _
                    .ObserveOn(SynchronizationContext.Current).
                Subscribe(Sub(__) CalculatedIntervals = ComputeCalculatedIntervals())

        End Sub

    End Class

End Namespace
