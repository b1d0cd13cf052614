' Builds an axis whose calculated intervals and actual bounds are set from outside by a
' ManagedAxisStrategy. The constructor registers the axis in the strategy's Axes collection, and
' the strategy writes both values through the IManagedAxis interface. Labels are formatted from
' the step size of the calculated intervals alone.
Imports System.Collections.ObjectModel
Imports System.Reactive
Imports System.Reactive.Linq


Namespace Charting
''' <summary>An axis whose primary settings are controlled by a manager.</summary>
Public Class ManagedAxis
    Inherits Axis
    Implements IManagedAxis

    Public Sub New(ByVal strategy As ManagedAxisStrategy, Optional ByVal backgrounds As IEnumerable(Of IAxisBackground) = Nothing)
        ' A strategy is required because the axis cannot get bounds or intervals without one.
        If (strategy Is Nothing) Then Throw New ArgumentNullException("strategy")

        _Strategy = strategy

        'initialize our backgrounds
        If backgrounds IsNot Nothing AndAlso backgrounds.Count > 0 Then
            ' Backgrounds are added before the axis joins the strategy, so it is registered fully
            ' set up.
            Me.Backgrounds.AddRange(backgrounds)
        End If

        'add ourself to the axes collection
        strategy.Axes.Add(Me)

    End Sub

    Private ReadOnly _Strategy As ManagedAxisStrategy

    Protected Overrides ReadOnly Property ValueFormatter As Func(Of Double, String)
        Get
            ' No custom format string exists here; a valid step size chooses the format, and
            ' otherwise plain ToString is used.
            If CalculatedIntervals.IsValid Then
                'figure out a format 
                Dim formatter = AxisUtility.GetFormatter(CalculatedIntervals.StepSize, Me.DecimalSeparator)
                Return Function(x) x.ToString(formatter)
            End If

            'default formatter
            Return Function(x) x.ToString()

        End Get
    End Property

    ''' <summary>
    ''' Shadows the base member as Protected but implements the interface, so only code holding an
    ''' IManagedAxis reference, such as the strategy, can set it.
    ''' </summary>
    Protected Shadows Property CalculatedIntervals As AxisBounds Implements IManagedAxis.CalculatedIntervals
        Get
            Return MyBase.CalculatedIntervals
        End Get
        Set(ByVal value As AxisBounds)
            MyBase.CalculatedIntervals = value
        End Set
    End Property

    Protected Shadows Property ActualBounds As AxisBounds Implements IManagedAxis.ActualBounds
        Get
            Return MyBase.ActualBounds
        End Get
        Set(ByVal value As AxisBounds)
            MyBase.ActualBounds = value
        End Set
    End Property

End Class
End Namespace
