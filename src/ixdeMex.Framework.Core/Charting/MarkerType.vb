Namespace Charting

    ''' <summary>
    ''' The shape drawn at each point of a line or scatter series. None draws no marker.
    ''' </summary>
    Public Enum MarkerType
        None = 0
        Circle
        BoundingBox
        Diamond
        Triangle
        Cross
        Plus
        Star
        Point
        Other
    End Enum

End Namespace
