Imports System.Reactive.Linq
Imports System.Threading
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting
    ''' <summary>
    ''' An axis with a fixed lower bound of 0 and fixed upper bound of 1, used for showing percentages/magnitudes.
    ''' </summary>
    Public Class MagnitudeAxis
        Inherits Axis
        Implements IRadialAxis

#Region "Properties"

        Private _Bounds As DataRange = DataRange.Invalid
        Public Property Bounds As DataRange Implements IRadialAxis.Bounds
            Get
                Return _Bounds
            End Get
            Set(value As DataRange)
                Me.SetValue(_Bounds, value, Nothing, "Bounds", False)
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
            'Avoid having the same upper and lower bound
            If Not Me.DataRange.IsValid() Then
                Return AxisBounds.Invalid
            Else
                Dim newMin = 0
                ' Rounding to one decimal, then raising to at least 1 and capping at 1, leaves
                ' newMax at 1 for any finite data maximum. For example, 0.43 gives 1.
                Dim newMax = Math.Max(Math.Round(Me.DataRange.Max, 1), 1)
                newMax = Math.Min(newMax, 1.0)
                ' With newMax held at 1 the span is 1, so the step is 0.05, giving 20 intervals.
                Dim stepSize = If(newMax - newMin > 5, 0.1, 0.05)
                Return New AxisBounds(newMin, newMax, stepSize)
            End If
        End Function

        ''' <summary>
        ''' Compute the <see cref="ActualBounds"/>
        ''' </summary>
        Private Function ComputeActualBounds() As AxisBounds
            If (AutoBounds.IsValid) Then
                Return AutoBounds
            Else
                ' Fallback when there is no valid data: a fixed 0 to 1 range in tenths.
                Return New AxisBounds(0.0, 1.0, 0.1)
            End If
        End Function

        ''' <summary>
        ''' Compute the <see cref="CalculatedIntervals"/>
        ''' </summary>
        Private Function ComputeCalculatedIntervals() As AxisBounds
            ' CalculatedIntervals simply mirror ActualBounds, step included.
            Return ActualBounds
        End Function

        Public Sub New()
            'AutoBounds is only changed when DataRange changes.
            Me.WhenPropertyChanged(Function(o) o.DataRange).ObserveOn(SynchronizationContext.Current).
                Subscribe(Sub() AutoBounds = ComputeAutoBounds())

            ' Chain of recomputation: DataRange updates AutoBounds, which updates ActualBounds, which
            ' updates CurrentExtents and CalculatedIntervals. SynchronizationContext.Current is
            ' captured when the constructor runs, so updates are posted to the constructing
            ' thread's context.
            Me.WhenPropertyChanged(Function(o) o.Bounds).ToUnit().
                Merge(Me.WhenPropertyChanged(Function(o) o.AutoBounds).ToUnit()).ObserveOn(SynchronizationContext.Current).
                Subscribe(Sub() ActualBounds = ComputeActualBounds())

            Me.WhenPropertyChanged(Function(o) o.ActualBounds).ObserveOn(SynchronizationContext.Current).
                Subscribe(Sub(__) CurrentExtents = ActualBounds.ToDataRange())

            'CalculatedIntervals is changed when ActualBounds changes.
            Me.WhenPropertyChanged(Function(o) o.ActualBounds).ObserveOn(SynchronizationContext.Current).
                Subscribe(Sub(__) CalculatedIntervals = ComputeCalculatedIntervals())
        End Sub

#End Region

    End Class

End Namespace
