Namespace Charting

    ''' <summary>
    ''' Pairs a raw axis value with the axis it belongs to.
    ''' </summary>
    Public Class AxisValue
        Public Sub New(axis As IAxis, value As Double)
            _Axis = axis
            _Value = value
        End Sub

        Private _Axis As IAxis
        ''' <summary>
        ''' Provides access to the axis object that generated this Value.
        ''' </summary>
        Public ReadOnly Property Axis As IAxis
            Get
                Return _Axis
            End Get
        End Property

        Private _Value As Double
        ''' <summary>
        ''' Provides access to the raw value that this object represents.
        ''' </summary>
        Public ReadOnly Property Value As Double
            Get
                Return _Value
            End Get
        End Property

        ''' <summary>
        ''' Treats Value as DateTime ticks. CLng rounds to the nearest whole tick, and values
        ''' outside the DateTime tick range throw ArgumentOutOfRangeException.
        ''' </summary>
        Public Function DateTimeValue() As Date
            Return New Date(CLng(Me.Value))
        End Function

    End Class
End Namespace
