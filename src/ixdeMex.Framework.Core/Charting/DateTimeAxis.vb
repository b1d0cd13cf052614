' Treats the raw double values of a LinearAxis as Date tick counts. It formats labels as dates and
' exposes Bounds as a DateTimeRange. It also replaces the linear bound and interval logic: the
' exact min and max are kept, and the span is split into ActualIntervals whole-tick steps. The
' three Compute overrides build on each other. Auto bounds come from the data range, actual bounds
' from the auto bounds or the explicit base Bounds, and calculated intervals from the current
' extents.
Imports ixdeMex.Framework.Core.Data

Namespace Charting

    Public Class DateTimeAxis
        Inherits LinearAxis

        Public Sub New(Optional backgrounds As IEnumerable(Of IAxisBackground) = Nothing)
            MyBase.New()

            ' Count enumerates the sequence; Nothing or an empty sequence leaves Backgrounds as
            ' the base constructor set it.
            If Not backgrounds Is Nothing AndAlso backgrounds.Count > 0 Then
                Me.Backgrounds.AddRange(backgrounds)
            End If
            Me.Position = AxisPosition.Bottom
            Me.DisplayTitle = False
            ' vbNewLine splits each label into a date line and a time line.
            Me.ValueFormatString = "yyyy-MM-dd" & vbNewLine & "HH:mm:ss"
        End Sub


#Region " Date conversion helpers "


        ''' <summary>
        ''' Provides access to the valueFormater for this axis that actually formats the 
        ''' incoming raw values as a date.
        ''' </summary>
        Protected Overrides ReadOnly Property ValueFormatter As Func(Of Double, String)
            Get
                ' Three modes: an empty format uses the Date default text, and a format containing
                ' "{" is a composite format with the date as argument 0, such as "{0:dd MMM}". Any
                ' other format is a custom date pattern. Each lambda reads ValueFormatString
                ' through Me when it runs, so a later change to the format string also affects a
                ' formatter that was already returned.
                If String.IsNullOrEmpty(Me.ValueFormatString) Then
                    ' CLng rounds the double to the nearest whole tick before it is turned into a
                    ' Date.
                    Return Function(x As Double) New Date(CLng(x)).ToString
                ElseIf Me.ValueFormatString.Contains("{") Then
                    Return Function(x As Double) String.Format(Me.ValueFormatString, New Date(CLng(x)))
                Else
                    Return Function(x As Double) New Date(CLng(x)).ToString(Me.ValueFormatString)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Provides easy access to the current Bounds of this axis formated as Date Values rather than
        ''' the raw double values.
        ''' </summary>
        Public Overloads Property Bounds As DateTimeRange
            Get
                ' Invalid base bounds are reported as DateTimeRange.Empty rather than as dates
                ' built from meaningless values.
                If Not MyBase.Bounds.IsValid() Then Return DateTimeRange.Empty
                Return New DateTimeRange(New Date(CLng(MyBase.Bounds.Min)), New Date(CLng(MyBase.Bounds.Max)))
            End Get
            Set(value As DateTimeRange)
                If value.IsEmpty Then
                    MyBase.Bounds = DataRange.Invalid
                Else
                    ' The Date ticks are stored as doubles in the base DataRange.
                    MyBase.Bounds = New DataRange(value.StartDateTime.Ticks, value.EndDateTime.Ticks)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Calculates the automatic axis bounds based on the min/max of the data this axis represents.
        ''' </summary>
        Protected Overrides Function ComputeAutoBounds() As AxisBounds
            ' A zero or negative interval count would make CreateBounds divide by zero or go
            ' negative, so it is reported as Invalid.
            If Me.ActualIntervals <= 0 Then Return AxisBounds.Invalid
            Return CreateBounds(Me.DataRange.Min, Me.DataRange.Max)
        End Function

        Protected Overrides Function ComputeActualBounds() As AxisBounds
            If Me.ActualIntervals <= 0 Then Return AxisBounds.Invalid
            ' If only one end is automatic, it comes from the data range and the other end comes
            ' from the explicit base Bounds.
            If Me.HasAutoBoundsMax AndAlso Me.HasAutoBoundsMin Then Return Me.AutoBounds

            Dim newMin As Double = 0
            Dim newMax As Double = 0
            If Me.HasAutoBoundsMax Then
                newMin = MyBase.Bounds.Min
                newMax = Me.DataRange.Max
            ElseIf Me.HasAutoBoundsMin Then
                newMin = Me.DataRange.Min
                newMax = MyBase.Bounds.Max
            Else
                newMin = MyBase.Bounds.Min
                newMax = MyBase.Bounds.Max
            End If
            Return CreateBounds(newMin, newMax)
        End Function

        Protected Overrides Function ComputeCalculatedIntervals() As AxisBounds
            If Me.CurrentExtents.IsValid() = False OrElse Me.ActualIntervals = 0 Then Return AxisBounds.Invalid

            ' When zoomed fully out, ActualBounds is reused so the steps match those of the whole
            ' axis.
            If Me.CurrentExtents = Me.ActualBounds.ToDataRange Then Return Me.ActualBounds

            Return CreateBounds(Me.CurrentExtents.Min, Me.CurrentExtents.Max)
        End Function

        Private Function CreateBounds(min As Double, max As Double) As AxisBounds
            ' An hour of ticks (36,000,000,000) over 6 intervals gives a step of 6,000,000,000
            ' ticks, which is ten minutes. Floor drops fractional ticks, so the last step may stop
            ' short of max, which stays exact.
            Dim step1 = Math.Floor((max - min) / Me.ActualIntervals)
            Return New AxisBounds(min, max, step1)
        End Function

#End Region

    End Class

End Namespace
