' An immutable radius and angle pair that locates a point in polar space. Equality compares both
' fields exactly, and the hash code mixes both fields.
Imports ixdeMex.Framework.Core.Utilities

Namespace Charting
    Public Structure PolarValue

        ''' <summary>
        ''' The fields are assigned only here, so an instance never changes after construction.
        ''' </summary>
        Public Sub New(radiusValue As Double, angleValue As Double)
            Me._RadiusValue = radiusValue
            Me._AngleValue = angleValue
        End Sub

        Private _RadiusValue As Double
        Public ReadOnly Property RadiusValue As Double
            Get
                Return Me._RadiusValue
            End Get
        End Property

        Private _AngleValue As Double
        Public ReadOnly Property AngleValue As Double
            Get
                Return Me._AngleValue
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return $"RadiusValue: {RadiusValue}, AngleValue: {AngleValue}"
        End Function

        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            ' Checking the type first makes Nothing or a foreign object return False before the
            ' cast.
            Return TypeOf obj Is PolarValue AndAlso Me = CType(obj, PolarValue)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' Multiplying by the Long literal 397& keeps the arithmetic in Long.
            ' ToUncheckedInteger then narrows the result to an Integer hash.
            Return ((RadiusValue.GetHashCode * 397&) Xor AngleValue.GetHashCode).ToUncheckedInteger()
        End Function

        Public Shared Operator =(p1 As PolarValue, p2 As PolarValue) As Boolean
            ' Both values are compared with exact Double equality and no tolerance.
            Return p1.RadiusValue = p2.RadiusValue AndAlso p1.AngleValue = p2.AngleValue
        End Operator

        Public Shared Operator <>(p1 As PolarValue, p2 As PolarValue) As Boolean
            Return Not (p1 = p2)
        End Operator

    End Structure

End Namespace
