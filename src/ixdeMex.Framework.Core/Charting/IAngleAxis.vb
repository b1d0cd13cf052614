Imports ixdeMex.Framework.Core.Math

Namespace Charting
''' <summary>
''' Angle axis used by polar series; its bounds run from StartAngle to EndAngle.
''' </summary>
Public Interface IAngleAxis
    Inherits IAxis

    ''' <summary>
    ''' Gets or sets the angle where the axis starts, in degrees.
    ''' </summary>
    Property StartAngle As Double

    ''' <summary>
    ''' Gets or sets the angle where the axis ends, in degrees.
    ''' </summary>
    Property EndAngle As Double

    ''' <summary>
    ''' Gets the nice delta to be used for plot intervals (if charting).
    ''' </summary>
    ReadOnly Property MajorStep() As Double
End Interface
End Namespace
