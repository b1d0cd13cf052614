' Makes a set of managed axes show the same data span. The widest padded interval range among them
' sets one width, and every axis uses that width centred on its own data. A change to MaxIntervals
' or to any axis's DataRange recomputes the width and resets every axis's bounds and extents.
' Other changes to an axis's CurrentExtents only refresh each axis's interval ticks. The
' _UpdatingIntervals flag keeps the strategy's own extent writes from triggering that refresh.
Imports System.Reactive
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM
Imports DynamicData
Imports DynamicData.Binding

Namespace Charting
    Public MustInherit Class ManagedAxisStrategy
        Inherits NotificationObject

        ReadOnly Property Axes As New ObservableCollectionExtended(Of IManagedAxis)
    End Class

    Public Class EqualRangeAxisStrategy
        Inherits ManagedAxisStrategy

        Public Sub New()
            Me.WhenValueChanged(Function(x) x.MaxIntervals).ToUnit.
                Merge(Me.Axes.WatchCollection(Function(x) x.DataRange).ToUnit).
                Subscribe(Sub() Me.CalculateBounds())

            Me.Axes.WhenItemPropertyChanged(Function(x) x.CurrentExtents).
                Where(Function(__) Not _UpdatingIntervals).
                Subscribe(AddressOf UpdateCalculatedIntervals)
        End Sub

        ''' <summary>
        ''' Axis whose padded bounds won in the last CalculateBounds, or Nothing when no axis gave
        ''' valid bounds.
        ''' </summary>
        Private _MaxBoundsAxis As IManagedAxis
        Private _UpdatingIntervals As Boolean

        Private Sub CalculateBounds()
            Dim maxBounds As AxisBounds = AxisBounds.Invalid
            _MaxBoundsAxis = Nothing

            For Each axis In Me.Axes
                Dim bounds = AxisUtility.CalculateIntervalsWithPadding(axis.DataRange, MaxIntervals)
                If bounds.IsValid Then
                    ' Axes with invalid bounds are skipped, and the larger bounds win by the
                    ' AxisBounds comparison. If no axis is valid, MaxBounds stays
                    ' AxisBounds.Invalid.
                    If Not maxBounds.IsValid OrElse bounds > maxBounds Then
                        maxBounds = bounds
                        _MaxBoundsAxis = axis
                    End If
                End If
            Next

            Me.MaxBounds = maxBounds

            'Apply bounds to other axes
            Me.UpdateIntervals()
        End Sub

        Private Sub UpdateIntervals()

            ' Suppresses UpdateCalculatedIntervals while CurrentExtents is assigned below.
            _UpdatingIntervals = True

            Dim b = Me.MaxBounds
            ' Half the widest range. For example, a range of 100 and an axis centred at 30 give a
            ' window of -20 to 80, which CalculateIntervals then turns into that axis's bounds.
            Dim spacing = b.Range / 2

            For Each axis In Me.Axes
                Dim c = axis.DataRange.Center
                Dim bounds = AxisUtility.CalculateIntervals(New DataRange(c - spacing, c + spacing), MaxIntervals)

                axis.CalculatedIntervals = bounds
                axis.ActualBounds = bounds

                axis.CurrentExtents = bounds.ToDataRange
            Next


            _UpdatingIntervals = False
        End Sub

        Private Sub UpdateCalculatedIntervals(axis As IManagedAxis)
            ' Recomputes every axis from its own current extents, not only the axis that changed.
            For Each axis In Me.Axes
                axis.CalculatedIntervals = AxisUtility.CalculateIntervals(axis.CurrentExtents, MaxIntervals)
            Next
        End Sub

        Private _MaxIntervals As Integer = 10

        Protected Property MaxIntervals As Integer
            Get
                Return _MaxIntervals
            End Get
            Private Set(value As Integer)
                ' The setter is private, so the value changes only inside this class. Any change
                ' re-runs CalculateBounds through the constructor's subscription.
                Me.SetValue(_MaxIntervals, value)
            End Set
        End Property

        Private _MaxBounds As AxisBounds

        Protected Property MaxBounds As AxisBounds
            Get
                Return _MaxBounds
            End Get
            Private Set(value As AxisBounds)
                Me.SetValue(_MaxBounds, value)
            End Set
        End Property

    End Class
End Namespace
