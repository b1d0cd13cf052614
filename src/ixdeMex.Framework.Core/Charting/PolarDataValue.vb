' An immutable value for one polar heat map cell: a radius, an angle and the data value at that
' position. Equality compares all three fields exactly, and the hash code mixes all three fields.
Imports ixdeMex.Framework.Core.Utilities

Namespace Charting
    Public Structure PolarDataValue

        ''' <summary>
        ''' The fields are set only here, which keeps each instance unchangeable after construction.
        ''' </summary>
        Public Sub New(radiusValue As Double, angleValue As Double, dataValue As Double)
            Me._RadiusValue = radiusValue
            Me._AngleValue = angleValue
            Me._DataValue = dataValue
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

        Private _DataValue As Double
        Public ReadOnly Property DataValue As Double
            Get
                Return Me._DataValue
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return $"RadiusValue: {RadiusValue}, AngleValue: {AngleValue}, DataValue: {DataValue}"
        End Function

        Public Overloads Overrides Function Equals(obj As Object) As Boolean
            ' The TypeOf check runs before the cast, so Nothing or an object of another type
            ' returns False instead of throwing.
            Return TypeOf obj Is PolarDataValue AndAlso Me = CType(obj, PolarDataValue)
        End Function

        Public Overrides Function GetHashCode() As Integer
            ' The 397& literal makes the multiplications run in Long, which avoids Integer
            ' overflow. ToUncheckedInteger then narrows the mixed value back to an Integer hash.
            Return ((((RadiusValue.GetHashCode * 397&) Xor AngleValue.GetHashCode) * 397&) Xor DataValue.GetHashCode).ToUncheckedInteger()
        End Function

        Public Shared Operator =(p1 As PolarDataValue, p2 As PolarDataValue) As Boolean
            ' The comparison uses plain Double equality with no tolerance, so 1.0 and 1.0000001
            ' count as different cells.
            Return p1.RadiusValue = p2.RadiusValue AndAlso p1.AngleValue = p2.AngleValue AndAlso p1.DataValue = p2.DataValue
        End Operator

        Public Shared Operator <>(p1 As PolarDataValue, p2 As PolarDataValue) As Boolean
            Return Not (p1 = p2)
        End Operator

    End Structure

End Namespace
