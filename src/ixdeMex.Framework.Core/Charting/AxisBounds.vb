' Value describing an axis span from MinValue to MaxValue with a step size, plus figures derived
' from them. NaN marks a missing value: Invalid has NaN in all three fields, and Range, Intervals
' and IsValid check for it. FromValues orders its two ends, so callers need not know which one is
' smaller. Equality compares all three fields, while > and < compare only Range.
Namespace Charting

    Public Structure AxisBounds

#Region "Private Helper"

        Private _MinValue As Double
        Private _MaxValue As Double
        Private _StepSize As Double
        Private Shared _Invalid As New AxisBounds(Double.NaN, Double.NaN, Double.NaN)

#End Region 'Private Helper

#Region "Factory"

        Public Shared ReadOnly Property Invalid As AxisBounds
            Get
                Return AxisBounds._Invalid
            End Get
        End Property

        ''' <summary>
        ''' Swaps the ends when needed, so FromValues(10, 2, 1) gives Min 2 and Max 10. Equal ends,
        ''' or a NaN end (which makes the comparison False), take the second branch, so
        ''' FromValues(5, 5, 1) gives bounds that IsValid rejects.
        ''' </summary>
        Public Shared Function FromValues(value1 As Double, value2 As Double, stepSize As Double) As AxisBounds

            If value1 < value2 Then
                Return New AxisBounds(value1, value2, stepSize)
            Else
                Return New AxisBounds(value2, value1, stepSize)
            End If
        End Function

#End Region 'Factory

#Region "Init"

        Public Sub New(minValue As Double, maxValue As Double, stepSize As Double)
            Me._MinValue = minValue
            Me._MaxValue = maxValue
            Me._StepSize = stepSize
        End Sub

#End Region 'Init

#Region "Properties"

        Public ReadOnly Property MinValue As Double
            Get
                Return Me._MinValue
            End Get
        End Property

        Public ReadOnly Property MaxValue As Double
            Get
                Return Me._MaxValue
            End Get
        End Property

        Public ReadOnly Property StepSize As Double
            Get
                Return Me._StepSize
            End Get
        End Property

        Public ReadOnly Property Range As Double
            Get
                If (Double.IsNaN(Me.MinValue)) OrElse (Double.IsNaN(Me.MaxValue)) Then Return Double.NaN

                Return Me.MaxValue - Me.MinValue
            End Get
        End Property

        Public ReadOnly Property Intervals As Integer
            Get
                Dim range = Me.Range

                ' A zero or NaN step yields 0 instead of dividing. CInt rounds half to even: a
                ' range of 10 with step 4 is 2.5 and gives 2, and with step 3 it is 3.33 and gives
                ' 3.
                If (Double.IsNaN(range)) OrElse (Double.IsNaN(Me.StepSize)) OrElse (Me.StepSize = 0) Then Return 0

                Return CInt(range / Me.StepSize)
            End Get
        End Property

        Public ReadOnly Property Center As Double
            Get
                ' Midpoint: Min 2 and Max 10 give 8 / 2 + 2 = 6. NaN bounds make it NaN through
                ' Range.
                Return (Me.Range / 2) + Me.MinValue
            End Get
        End Property

#End Region 'Properties

#Region "Methods"

        ''' <summary>
        ''' Requires all three values to be numbers and Min strictly below Max; a zero or negative
        ''' step still passes.
        ''' </summary>
        Public Function IsValid() As Boolean

            If Double.IsNaN(Me.MinValue) Then Return False
            If Double.IsNaN(Me.MaxValue) Then Return False
            If Double.IsNaN(Me.StepSize) Then Return False

            If Me.MinValue >= Me.MaxValue Then Return False

            Return True
        End Function

        ''' <summary>
        ''' Inclusive at both ends. Any comparison with NaN is False, so Invalid contains no value.
        ''' </summary>
        Public Function WithinBounds(value As Double) As Boolean
            Return (value >= Me.MinValue) AndAlso (value <= Me.MaxValue)
        End Function

        Public Overrides Function Equals(obj As Object) As Boolean

            If Not TypeOf obj Is AxisBounds Then Return False

            Dim other = DirectCast(obj, AxisBounds)

            Return Me = other
        End Function

        ''' <summary>
        ''' Built from the same three fields as =, so bounds that compare equal also hash alike.
        ''' </summary>
        Public Overrides Function GetHashCode() As Integer
            Return Me.MinValue.GetHashCode Xor Me.MaxValue.GetHashCode Xor Me.StepSize.GetHashCode
        End Function

        ''' <summary>
        ''' Equal to
        ''' </summary>
        ''' <param name="i1">First cell</param>
        ''' <param name="i2">Second cell</param>
        Public Shared Operator =(i1 As AxisBounds, i2 As AxisBounds) As Boolean
            ' NaN never equals NaN, so Invalid = Invalid is False, and Equals gives the same
            ' result.
            Return (i1.MinValue = i2.MinValue) AndAlso (i1.MaxValue = i2.MaxValue) AndAlso (i1.StepSize = i2.StepSize)
        End Operator

        ''' <summary>
        ''' Not equal to
        ''' </summary>
        ''' <param name="i1">First cell</param>
        ''' <param name="i2">Second cell</param>
        Public Shared Operator <>(i1 As AxisBounds, i2 As AxisBounds) As Boolean
            Return Not (i1 = i2)
        End Operator

        ''' <summary>
        ''' Greater than
        ''' </summary>
        ''' <param name="i1">First cell</param>
        ''' <param name="i2">Second cell</param>
        Public Shared Operator >(i1 As AxisBounds, i2 As AxisBounds) As Boolean
            ' Compares widths only, so 0-10 and 5-15 are neither > nor < each other.
            Return i1.Range > i2.Range
        End Operator

        ''' <summary>
        ''' Less than
        ''' </summary>
        ''' <param name="i1">First cell</param>
        ''' <param name="i2">Second cell</param>
        Public Shared Operator <(i1 As AxisBounds, i2 As AxisBounds) As Boolean
            Return i1.Range < i2.Range
        End Operator

        Public Overrides Function ToString() As String

            ' For example, Min 0, Max 10 and Step 2 print as 0-10:5.
            Return $"{Me.MinValue}-{Me.MaxValue}:{Me.Intervals}"
        End Function

#End Region 'Methods

    End Structure

End Namespace
