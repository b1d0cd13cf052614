' An angular axis whose bounds and tick step are derived from a start angle, an end angle and an
' interval count. Changing any of those three properties reruns GetCalculatedIntervals and writes
' the same result into ActualBounds, CurrentExtents and CalculatedIntervals, which MajorStep then
' reads. A module adds extension helpers on the interface that test whether an axis spans a full
' circle and that cap its span at 360 degrees. A shared formatter turns the four compass angles
' into letters.
Imports ixdeMex.Framework.Core.MVVM

Namespace Charting
    Public Class AngleAxis
        Inherits Axis
        Implements IAngleAxis

#Region "Properties"
        Private _StartAngle As Double
        Public Property StartAngle As Double Implements IAngleAxis.StartAngle
            Get
                Return _StartAngle
            End Get
            Set(value As Double)
                Me.SetValue(_StartAngle, value, Nothing, "StartAngle", False)
            End Set
        End Property

        Private _EndAngle As Double
        Public Property EndAngle As Double Implements IAngleAxis.EndAngle
            Get
                Return _EndAngle
            End Get
            Set(value As Double)
                Me.SetValue(_EndAngle, value, Nothing, "EndAngle", False)
            End Set
        End Property

        Private _Intervals As Integer
        Public Property Intervals As Integer
            Get
                Return _Intervals
            End Get
            Set(value As Integer)
                Me.SetValue(_Intervals, value, Nothing, "Intervals", False)
            End Set
        End Property
#End Region

        Public Sub New()
            ' The bounds and the step follow the angles and the interval count.
            Me.WhenAnyPropertyChanged(Function(x) x.StartAngle, Function(x) x.EndAngle, Function(x) x.Intervals) _
                .Subscribe(Sub(__)
                               ' ActualBounds is assigned first because CurrentExtents on the next
                               ' line is derived from it.
                               ActualBounds = GetCalculatedIntervals(StartAngle, EndAngle, Intervals)
                               CurrentExtents = ActualBounds.ToDataRange()
                               ' CalculatedIntervals mirrors ActualBounds, so MajorStep always
                               ' reports the step computed here.
                               CalculatedIntervals = ActualBounds
                           End Sub).DisposeWith(Me)
        End Sub

        ''' <summary>
        ''' The step between two ticks, in degrees.
        ''' </summary>
        Public ReadOnly Property MajorStep As Double Implements IAngleAxis.MajorStep
            Get
                Return CalculatedIntervals.StepSize
            End Get
        End Property

        Private Function GetCalculatedIntervals(startAngle As Double,
                                                endAngle As Double,
                                                intervals As Integer) As AxisBounds
            ' The step uses the absolute span, so direction does not matter: start 90, end 0 and 4
            ' intervals give a step of 22.5.
            Dim minAngle = Math.Min(startAngle, endAngle)
            ' The division is done in Double, so zero intervals give Infinity, or NaN when the
            ' span is also zero.
            Dim stepSize = Math.Abs(Math.Max(startAngle, endAngle) - minAngle) / intervals
            ' The bounds keep the original start and end order; only the step is taken from the
            ' sorted pair.
            Return New AxisBounds(startAngle, endAngle, stepSize)
        End Function

        Public Shared Function CompassFormatter(value As Double) As String
            ' Matching is exact: 360 or 90.0001 fall through to Nothing, so only those four angles
            ' get a label.
            Select Case value
                Case 0.0 : Return "N"
                Case 90.0 : Return "E"
                Case 180.0 : Return "S"
                Case 270.0 : Return "W"
                Case Else : Return Nothing
            End Select
        End Function

    End Class

    Public Module IAngleAxisExtensions

        <System.Runtime.CompilerServices.Extension>
        Public Function IsFullCircle(axis As IAngleAxis) As Boolean
            Dim maxAngle = Math.Max(axis.StartAngle, axis.EndAngle)
            Dim minAngle = Math.Min(axis.StartAngle, axis.EndAngle)

            ' The tolerance of 0.001 absorbs rounding, so -180 to 180 and 0 to 359.9995 both count
            ' as a full circle.
            Return (Math.Abs(maxAngle - minAngle - 360.0) < 0.001)
        End Function

        <System.Runtime.CompilerServices.Extension>
        Public Function TotalDegrees(axis As IAngleAxis) As Double
            Dim maxAngle = Math.Max(axis.StartAngle, axis.EndAngle)
            Dim minAngle = Math.Min(axis.StartAngle, axis.EndAngle)
            Dim degrees = Math.Abs(maxAngle - minAngle)

            ' A span of 0 to 720 therefore reports 360, while 30 to 120 reports 90.
            If degrees > 360.0 Then ' ensure that we don't exceed 360 degrees
                Return 360.0
            Else
                Return degrees
            End If
        End Function

    End Module

End Namespace
