Namespace Charting

    ''' <summary>
    ''' Chooses axis bounds and a 1/2/5 step size. It pads auto bounds by a grace fraction, pulls
    ''' them to zero when they are close to it, and snaps them to the step.
    ''' </summary>
    Public Class AxisScale
        Public Sub New()
            Me.ZeroLever = 0.25
            Me.MinGrace = 0.1
            Me.MaxGrace = 0.1
            Me.TargetMajorXSteps = 7
            Me.TargetMajorYSteps = 7
            Me.TargetMinorXSteps = 5
            Me.TargetMinorYSteps = 5
        End Sub


#Region " Properties "


        ' Properties: Ability to change scale properties.

        Private _ZeroLever As Double
        ''' <summary>
        ''' Fraction of the span below which an auto min that is positive drops to 0, or an auto max
        ''' that is negative rises to 0.
        ''' </summary>
        Public Property ZeroLever() As Double
            Get
                Return Me._ZeroLever
            End Get
            Set(value As Double)
                Me._ZeroLever = value
            End Set
        End Property

        Private _MinGrace As Double
        ''' <summary>
        ''' Fraction of the data span subtracted from an auto min as padding. MaxGrace adds the same
        ''' kind of padding to an auto max.
        ''' </summary>
        Public Property MinGrace() As Double
            Get
                Return Me._MinGrace
            End Get
            Set(value As Double)
                Me._MinGrace = value
            End Set
        End Property

        Private _MaxGrace As Double
        Public Property MaxGrace() As Double
            Get
                Return Me._MaxGrace
            End Get
            Set(value As Double)
                Me._MaxGrace = value
            End Set
        End Property

        Private _TargetMajorXSteps As Integer
        Public Property TargetMajorXSteps() As Integer
            Get
                Return Me._TargetMajorXSteps
            End Get
            Set(value As Integer)
                Me._TargetMajorXSteps = value
            End Set
        End Property

        Private _TargetMajorYSteps As Integer
        Public Property TargetMajorYSteps() As Integer
            Get
                Return Me._TargetMajorYSteps
            End Get
            Set(value As Integer)
                Me._TargetMajorYSteps = value
            End Set
        End Property

        Private _TargetMinorXSteps As Integer
        Public Property TargetMinorXSteps() As Integer
            Get
                Return Me._TargetMinorXSteps
            End Get
            Set(value As Integer)
                Me._TargetMinorXSteps = value
            End Set
        End Property

        Private _TargetMinorYSteps As Integer
        Public Property TargetMinorYSteps() As Integer
            Get
                Return Me._TargetMinorYSteps
            End Get
            Set(value As Integer)
                Me._TargetMinorYSteps = value
            End Set
        End Property
#End Region

        Public Function PickAutoBounds(range As DataRange, maxIntervals As Integer, isXAxis As Boolean) As AxisBounds
            Return PickBounds(range, Nothing, Nothing, Nothing, maxIntervals, isXAxis)
        End Function

        ''' <summary>
        ''' Explicit min, max and interval values are kept as given; only the missing ones are
        ''' worked out. An invalid range or a maxIntervals of 0 gives AxisBounds.Invalid.
        ''' </summary>
        Public Function PickBounds(range As DataRange, explicitMin As Double?, explicitMax As Double?, explicitIntervals As Integer?, maxIntervals As Integer, isXAxis As Boolean) As AxisBounds

            If Not range.IsValid() OrElse maxIntervals = 0 Then Return AxisBounds.Invalid

            Dim findMin As Boolean = Not explicitMin.HasValue
            Dim tempMin As Double = If(findMin, 0, explicitMin.Value)

            Dim findMax As Boolean = Not explicitMax.HasValue
            Dim tempMax As Double = If(findMax, 0, explicitMax.Value)

            Dim findIntervals As Boolean = Not explicitIntervals.HasValue
            Dim tempStep As Double

            ' demand min < max
            Dim proposedMin, proposedMax, proposedRange As Double
            proposedMin = range.Min
            proposedMax = range.Max
            proposedRange = proposedMax - proposedMin

            If findMin Then
                tempMin = proposedMin
                ' Padding is applied only when the min is already negative or stays non-negative
                ' after padding, so padding never pushes a positive min below zero. With data
                ' 2..12 and grace 0.1 the min becomes 1; with data 0.5..10.5 it stays 0.5.
                If tempMin < 0 OrElse proposedMin - (Me.MinGrace * proposedRange) >= 0 Then
                    tempMin = proposedMin - (Me.MinGrace * proposedRange)
                End If
            End If

            If findMax Then
                tempMax = proposedMax
                ' Mirror of the min rule: padding never pushes a negative max above zero.
                If tempMax > 0 OrElse proposedMax + (Me.MaxGrace * proposedRange) <= 0 Then
                    tempMax = proposedMax + (Me.MaxGrace * proposedRange)
                End If
            End If

            ' demand min < max 
            ' (if min was bounded there may be a conflict that needs to be resolved here)
            If tempMax = tempMin Then
                ' Flat data is widened only when both ends are automatic. A value of 10 becomes
                ' 9.5..10.5, and -10 becomes -10.5..-9.5; values at or near zero become -1..1.
                If findMin AndAlso findMax Then
                    If Math.Abs(tempMax) > 1.0E-100 Then
                        tempMax *= If(tempMin < 0, 0.95, 1.05)
                        tempMin *= If(tempMin < 0, 1.05, 0.95)
                    Else
                        tempMax = 1
                        tempMin = -1
                    End If
                End If
            End If

            ' if Explicit bounds make no sence or are expired (therefore adjust them)
            If tempMax <= tempMin Then
                ' An explicit bound that conflicts with an automatic one moves the automatic side
                ' by 1. When both bounds are explicit and inverted, they are left as they are.
                If findMax Then
                    tempMax = tempMin + 1
                ElseIf findMin Then
                    tempMin = tempMax - 1
                End If
            End If

            ' enforce min size
            If tempMax - tempMin < 0.000000000000000000000000000001 Then
                ' Spans too small to divide are widened by 20% of each automatic bound's
                ' magnitude, or by 0.2 when that bound is zero.
                If findMax Then
                    tempMax += 0.2 * If(tempMax = 0, 1, Math.Abs(tempMax))
                End If
                If findMin Then
                    tempMin -= 0.2 * If(tempMin = 0, 1, Math.Abs(tempMin))
                End If
            End If

            ' apply zero lever, zero axis when close to it
            ' (when not specified explicitly)
            '
            '        (low)          (medium)          (high)
            ' |---|----x-----|   |---|------x---|   |---|-------x-|
            '    min x-------0       min x-------0   min 0---x-----|
            ' 0--------------x    0------------x     0-----x--------|
            If findMin AndAlso tempMin > 0 AndAlso tempMin / (tempMax - tempMin) < Me.ZeroLever Then
                ' For example, min 1 and max 21 give 1/20 = 0.05, which is below the default 0.25,
                ' so the axis starts at 0.
                tempMin = 0
            End If
            If findMax AndAlso tempMax < 0 AndAlso Math.Abs(tempMax / (tempMax - tempMin)) < Me.ZeroLever Then
                tempMax = 0
            End If

            ' determine step size
            If findIntervals Then
                Dim targetSteps As Integer
                targetSteps = If(isXAxis, Me.TargetMajorXSteps, Me.TargetMajorYSteps)
                ' The configured target never exceeds the caller's maxIntervals.
                If maxIntervals < targetSteps Then
                    targetSteps = maxIntervals
                End If
                ' Range 20 with 7 target steps gives 2.857. That rounds to a leading digit of 3,
                ' which is promoted to a step of 5.
                tempStep = CalcStepSize(tempMax - tempMin, targetSteps)
            Else
                ' The explicit count is capped at maxIntervals and used only as a target. The step
                ' is still promoted to 1/2/5, so the actual count can differ.
                Dim target = If(explicitIntervals.Value > maxIntervals, maxIntervals, explicitIntervals.Value)
                tempStep = CalcStepSize(tempMax - tempMin, target)
            End If

            ' adjust bounds to step size (if not explicit bounds)
            ' when adjusting min - adjust towards zero
            If findMin Then
                ' SafeMod is floor-based, so the min always moves down to a multiple of the step.
                ' For example, -3 with step 5 becomes -5, and 7 becomes 5.
                tempMin = tempMin - SafeMod(tempMin, tempStep)
            End If

            ' when adjusting max - round up to next step increase
            If findMax Then
                ' Rounds up to the next multiple of the step and leaves exact multiples unchanged.
                ' For example, 23 with step 5 becomes 25.
                tempMax = If(SafeMod(tempMax, tempStep) = 0, tempMax, tempMax + tempStep - SafeMod(tempMax, tempStep))
            End If

            Return New AxisBounds(tempMin, tempMax, tempStep)
        End Function

        ''' <summary>
        ''' Zoom-to-extents range with nice bounds, using at most 10 intervals. An invalid range or
        ''' a maxIntervals of 0 gives AxisBounds.Invalid.
        ''' </summary>
        Public Function PickExtents(currentExtents As DataRange, maxIntervals As Integer, isXAxis As Boolean) As AxisBounds
            If Not currentExtents.IsValid() OrElse maxIntervals = 0 Then Return AxisBounds.Invalid

            ' If auto-zoom is on, and you maximise a stdev window as the first on screen,
            ' it zooms right in for some reason. There seems no reason why someone would want 10 intervals or less
            ' on zoom-to-extent functionality so this fixes to that.
            maxIntervals = Math.Min(10, maxIntervals)

            Dim extents = GetNiceRange(currentExtents.Min, currentExtents.Max, maxIntervals, 2)
            Return extents

        End Function

        ''' <summary>
        ''' Calculates a range with nice bounds and a nice step size.
        ''' </summary>
        ''' <param name="min">The min.</param>
        ''' <param name="max">The max.</param>
        ''' <param name="maxIntervals">The max intervals.</param>
        ''' <param name="minorsPerMajor">The minors per major.</param>
        Private Function GetNiceRange(min As Double, max As Double, maxIntervals As Integer, Optional minorsPerMajor As Integer = 2) As AxisBounds

            ' At least 1 to avoid dividing by zero or a negative count. For example, 3..47 with 10
            ' intervals gives a span of 50 and a spacing of 5, so the bounds become 0..50.
            Dim safeMax = Math.Max(maxIntervals - 1, 1)
            Dim range = NiceNum(max - min, False)
            Dim spacing = NiceNum(range / safeMax, True)
            Dim newMin = Math.Floor(min / spacing) * spacing
            Dim newMax = Math.Ceiling(max / spacing) * spacing
            If newMax <= newMin Then newMax = newMin + spacing

            Dim extents As New AxisBounds(newMin, newMax, spacing)
            Return extents
        End Function

        ' This function matches most functions used to pick units for graph axes.
        Protected Overridable Function NiceNum(range As Double, round As Boolean) As Double

            Dim exponent As Double ' exponent of range
            Dim fraction As Double ' fractional part of range
            Dim niceFraction As Double ' nice, rounded fraction

            exponent = 0
            If range > 0 Then exponent = Math.Floor(Math.Log10(range))
            fraction = range / (10 ^ exponent)

            ' This fixes a bug where range/step was much bigger than required instead of being down to a silly amount like 0.94999999999999996
            ' as on the 1000 bar example
            ' eg. SOMETIMES Fraction was 1.0000000002 and therefore choice of niceFraction was 2 instead of 1!
            fraction = RoundOffAwayFromZero(fraction, 1)

            niceFraction = Double.NaN

            If round Then
                If fraction < 1.5 Then
                    niceFraction = 1

                ElseIf fraction < 3 Then
                    niceFraction = 2

                ElseIf fraction < 7 Then
                    niceFraction = 5

                Else
                    niceFraction = 10
                End If
            Else
                If fraction <= 1 Then
                    niceFraction = 1

                ElseIf fraction <= 2 Then
                    niceFraction = 2

                ElseIf fraction <= 5 Then
                    niceFraction = 5

                Else
                    niceFraction = 10
                End If
            End If

            Return niceFraction * (10 ^ exponent)
        End Function

        ''' <summary>
        ''' Scales by 10^decimals, adds 0.5 away from zero and truncates. For example, 2.25 becomes
        ''' 2.3 and 1.0000000002 becomes 1.0. New Decimal throws OverflowException for NaN or
        ''' infinite input.
        ''' </summary>
        Private Function RoundOffAwayFromZero(ByVal value As Double, ByVal decimals As Integer) As Double

            Dim maxPwr As Decimal = Convert.ToDecimal(10 ^ decimals)
            Dim dec As Integer = Math.Sign(value)
            Return Convert.ToDouble(Decimal.Truncate(Decimal.Add(New Decimal(value) * maxPwr, New Decimal(5, 0, 0, False, 1) * dec)) / maxPwr)

        End Function


        ' The following function resolves the issue of Mod on negative values (-1.0 in a mod 10 should be 9). 
        Protected Function SafeMod(x As Double, y As Double) As Double
            ' A zero step leaves the caller's bound unchanged instead of producing NaN.
            If y = 0 Then Return 0

            ' Uses floor instead of truncation, so the result always has the sign of y. For
            ' example, -3 with 5 gives 2.
            Dim i As Double = x / y
            Return y * (i - Math.Floor(i))
        End Function

        ''' <summary>
        ''' Rounds the leading digit to the nearest whole number, then promotes it to 1, 2, 5 or 10.
        ''' For example, 2.2 becomes 2 and 2.6 becomes 5.
        ''' </summary>
        Private Shared Function CalcStepSize(range As Double, targetSteps As Integer) As Double
            ' Calculate an initial guess at step size
            Dim tempStep As Double = range / targetSteps

            ' Get the magnitude of the step size
            Dim mag As Double = Math.Floor(Math.Log10(tempStep))
            Dim magPow As Double = 10.0 ^ mag

            ' Calculate most significant digit of the new step size
            Dim magMsd As Double = Math.Floor(tempStep / magPow + 0.5)

            ' promote the MSD to either 1, 2, or 5
            If magMsd > 5.0 Then
                magMsd = 10.0
            ElseIf magMsd > 2.0 Then
                magMsd = 5.0
            ElseIf magMsd > 1.0 Then
                magMsd = 2.0
            End If

            Return magMsd * magPow
        End Function

        Private Shared Function CalcBoundedStepSize(range As Double, maxSteps As Integer) As Double
            ' Calculate an initial guess at step size
            Dim tempStep As Double = range / maxSteps

            ' Get the magnitude of the step size
            Dim mag As Double = Math.Floor(Math.Log10(tempStep))
            Dim magPow As Double = 10.0 ^ mag

            ' Calculate most significant digit of the new step size
            Dim magMsd As Double = Math.Ceiling(tempStep / magPow)

            ' promote the MSD to either 1, 2, or 5
            If magMsd > 5.0 Then
                magMsd = 10.0
            ElseIf magMsd > 2.0 Then
                magMsd = 5.0
            ElseIf magMsd > 1.0 Then
                magMsd = 2.0
            End If

            Return magMsd * magPow
        End Function
    End Class

End Namespace
