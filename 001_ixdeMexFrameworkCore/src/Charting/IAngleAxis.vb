Imports ixdeMex.Framework.Core.Math

Namespace Charting
''' <summary>
''' Angle axis used by polar series; adds tick values and a direction.
''' </summary>
Public Interface IAngleAxis
    Inherits ITickAxis, IAxisHasDirection

    ''' <summary>
    ''' Gets the nice delta to be used for plot intervals (if charting).
    ''' </summary>
    ReadOnly Property MajorStep() As Double
End Interface
End Namespace
