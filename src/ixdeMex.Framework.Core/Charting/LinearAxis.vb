' Derives a linear axis's bounds, tick intervals and value formatting through a chain of
' property-change subscriptions set up in the constructor. A change to Intervals or
' ViewMaxIntervals updates ActualIntervals; data range, position and interval changes recompute
' AutoBounds and then ActualBounds; ActualBounds sets CurrentExtents, which feeds
' CalculatedIntervals. Changes to CalculatedIntervals, ValueFormatString or DecimalSeparator raise
' a change notice for ValueFormatter. Each bound and interval step hands the numeric choice to one
' shared AxisScale, passing explicit Bounds ends and any requested Intervals.
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Concurrency
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.MVVM
Imports DynamicData

Namespace Charting
''' <summary>An axis that calculates values linearly.</summary>
Public Class LinearAxis
    Inherits Axis

    ''' <summary>
    ''' Single scale shared by ComputeAutoBounds, ComputeActualBounds and
    ''' ComputeCalculatedIntervals.
    ''' </summary>
    Private ReadOnly _AxisScale As AxisScale

    Public Sub New()
        ' Assigned before any subscription is wired, so the Compute methods always find the scale
        ' set.
        _AxisScale = New AxisScale()

        'default, step sizes are one.
        CalculatedIntervals = New AxisBounds(0, 1, 1)

        'keep our formats up to speed
        Me.WhenAnyPropertyChanged(Function(x) x.ValueFormatString, Function(x) x.CalculatedIntervals, Function(x) x.DecimalSeparator) _
            .Subscribe(Sub(__) RaisePropertyChanged(Function() ValueFormatter))

        'keep our actual intervals up to date
        Me.WhenAnyPropertyChanged(Function(x) x.Intervals, Function(x) x.ViewMaxIntervals).StartWith(New EventPattern(Of PropertyChangedEventArgs)(Me, Nothing)) _
            .Select(Function(__) If(Intervals.HasValue, Intervals.Value, ViewMaxIntervals)) _
            .Subscribe(Sub(x) ActualIntervals = x).DisposeWith(Me)

        'computed axis bounds when our properties (range/min/max/user) update
        Me.WhenAnyPropertyChanged(Function(x) x.DataRange, Function(x) x.ViewMaxIntervals, Function(x) x.Position, Function(x) x.ActualIntervals) _
            .Subscribe(Sub() AutoBounds = ComputeAutoBounds()).DisposeWith(Me)

        'keep our actual bounds up to date
        Me.WhenAnyPropertyChanged(Function(x) x.AutoBounds, Function(x) x.Bounds, Function(x) x.Intervals, Function(x) x.DataRange, Function(x) x.ViewMaxIntervals, Function(x) x.Position) _
            .Subscribe(Sub() ActualBounds = ComputeActualBounds()).DisposeWith(Me)

        'keep our computed extents up to date
        Me.WhenAnyPropertyChanged(Function(x) x.ActualBounds) _
            .Subscribe(Sub() CurrentExtents = ActualBounds.ToDataRange()) _
            .DisposeWith(Me)

        'keep our calculated intervals up to date.
        Me.WhenAnyPropertyChanged(Function(x) x.CurrentExtents, Function(x) x.ActualIntervals, Function(x) x.ActualBounds, Function(x) x.ViewMaxIntervals, Function(x) x.Position) _
            .Subscribe(Sub() CalculatedIntervals = ComputeCalculatedIntervals()) _
            .DisposeWith(Me)
    End Sub

    Private _ValueFormatString As String

    ''' <summary>
    ''' Setting this raises a ValueFormatter change through the constructor subscription, so bound
    ''' labels reformat.
    ''' </summary>
    Public Property ValueFormatString As String
        Set(ByVal value As String)
            Me.SetValue(_ValueFormatString, value, Nothing, "ValueFormatString", False)
        End Set
        Get
            Return _ValueFormatString
        End Get
    End Property

    Protected Overrides ReadOnly Property ValueFormatter As Func(Of Double, String)
        Get
            Dim retVal As Func(Of Double, String)

            ' Picks the formatter by the string's shape: empty uses a format derived from the step
            ' size, "{0:N2}" goes through String.Format, and "N2" is passed to Double.ToString.
            If String.IsNullOrEmpty(ValueFormatString) Then
                ' Without a valid CalculatedIntervals there is no step size to derive a format
                ' from, so plain ToString is used.
                If CalculatedIntervals.IsValid() Then
                    Dim formatter = AxisUtility.GetFormatter(CalculatedIntervals.StepSize, DecimalSeparator)
                    retVal = Function(x) x.ToString(formatter)
                Else 'default formatter
                    retVal = Function(x) x.ToString()
                End If
            ElseIf ValueFormatString.Contains("{") Then 'composite
                retVal = Function(x) String.Format(ValueFormatString, x)
            Else 'format specifier
                retVal = Function(x) x.ToString(ValueFormatString)
            End If

            Return retVal
        End Get
    End Property

    ''' <summary>
    ''' Nothing means the interval count falls back to ViewMaxIntervals.
    ''' </summary>
    Private _Intervals As Int32?

    ''' <summary>Gets or sets the requested number of intervals in the chart. </summary>
    ''' <remarks>In all cases the actual value of intervals will be the requested amount or less.</remarks>
    Public Property Intervals As Int32?
        Get
            Return _Intervals
        End Get
        Set(ByVal value As Int32?)
            Me.SetValue(_Intervals, value, Nothing, "Intervals", False)
        End Set
    End Property

    Private _ActualIntervals As Int32
    ''' <summary>The actual number of intervals the current scale and bounds resulted in.</summary>
    Public Property ActualIntervals As Int32
        Private Set(ByVal value As Int32)
            ' Written only by the constructor subscription, e.g. Intervals = Nothing with
            ' ViewMaxIntervals = 8 gives 8, while Intervals = 5 gives 5.
            Me.SetValue(_ActualIntervals, value, Nothing, "ActualIntervals", False)
        End Set
        Get
            Return _ActualIntervals
        End Get
    End Property

    ''' <summary>
    ''' A NaN Min or Max leaves that end of the axis automatic; a number pins it.
    ''' </summary>
    Private _Bounds As DataRange = DataRange.Invalid
    Public Property Bounds As DataRange
        Get
            Return _Bounds
        End Get
        Set(value As DataRange)
            Me.SetValue(_Bounds, value, Nothing, "Bounds", False)
        End Set
    End Property

    Private _AutoBounds As AxisBounds
    ''' <summary>The automatically calculated bounds derived from our ranges and constraints.</summary>
    Public Property AutoBounds As AxisBounds
        Get
            Return _AutoBounds
        End Get
        Private Set(ByVal value As AxisBounds)
            Me.SetValue(_AutoBounds, value, Nothing, "AutoBounds", False)
        End Set
    End Property

    ''' <summary>
    ''' True when the lower end is automatic, i.e. Bounds.Min is NaN, not when an explicit value
    ''' exists.
    ''' </summary>
    Protected ReadOnly Property HasAutoBoundsMin As Boolean
        Get
            Return Double.IsNaN(Bounds.Min)
        End Get
    End Property

    Protected ReadOnly Property HasAutoBoundsMax As Boolean
        Get
            Return Double.IsNaN(Bounds.Max)
        End Get
    End Property

    Protected ReadOnly Property ExplictMin As Double?
        Get
            ' Nothing for an automatic lower end, otherwise the pinned minimum passed to
            ' PickBounds.
            Return If(HasAutoBoundsMin, Nothing, New Double?(Bounds.Min))
        End Get
    End Property

    Protected ReadOnly Property ExplictMax As Double?
        Get
            Return If(HasAutoBoundsMax, Nothing, New Double?(Bounds.Max))
        End Get
    End Property

    Private Function HasValidFormatter() As Boolean
        Return Not String.IsNullOrEmpty(ValueFormatString)
    End Function

    ''' <summary>
    ''' Counts the format's decimal digits after stripping braces, "0:" and "0."; "{0:0.00}" becomes
    ''' "00", so the smallest step is 0.01 and 5 intervals give a span of 0.05.
    ''' </summary>
    Private Function GetMinimumSpan(ByVal formatter As String, ByVal intervals As Int32) As Double

        Dim blip As String = formatter.Replace("{", "").Replace("}", "").Replace("0:", "").Replace("0.", "")

        Dim smallestStep As Double = 1.0 / Math.Pow(10.0, blip.Length)
        Dim min As Double = intervals * smallestStep

        Return min

    End Function

    Protected Overridable Function ComputeAutoBounds() As AxisBounds
        Return _AxisScale.PickAutoBounds(Me.DataRange, ViewMaxIntervals, Me.IsHorizontal)
    End Function

    Protected Overridable Function ComputeActualBounds() As AxisBounds
        ' With both ends automatic and no requested count, the already computed AutoBounds is
        ' reused; otherwise the scale picks bounds that honour any pinned ends and the requested
        ' count.
        If (HasAutoBoundsMax AndAlso HasAutoBoundsMin AndAlso Not Intervals.HasValue) Then
            Return AutoBounds 'auto everything
        Else
            Return _AxisScale.PickBounds(Me.DataRange, ExplictMin, ExplictMax, Intervals, ViewMaxIntervals,
                                         Me.IsHorizontal)
        End If
    End Function

    Protected Overridable Function ComputeCalculatedIntervals() As AxisBounds
        ' Zero intervals or invalid extents yield no usable ticks.
        If Not CurrentExtents.IsValid() OrElse ActualIntervals = 0 Then
            Return AxisBounds.Invalid
        ElseIf CurrentExtents = ActualBounds.ToDataRange() Then
            Return ActualBounds
        End If

        Return _AxisScale.PickExtents(CurrentExtents, ViewMaxIntervals, Me.IsHorizontal)
    End Function

End Class
End Namespace
