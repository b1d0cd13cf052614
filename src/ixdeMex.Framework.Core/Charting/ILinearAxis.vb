' Describes a linear axis whose tick values come from limits on the major and minor step counts,
' either returned by a function or computed by a Sub.
Imports ixdeMex.Framework.Core.Math

Namespace Charting
    Public Interface ILinearAxis : Inherits IAxis, IHasMajorStep

        Function GetTickValues(maximumMajorStepCount As Double, maximumMinorStepCount As Double) As TickValues

        Sub CalculateTickValues(maximumMajorStepCount As Double, maximumMinorStepCount As Double)

    End Interface
End Namespace
