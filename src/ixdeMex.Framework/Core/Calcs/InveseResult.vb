' Holds a distance, azimuth and vertical angle together as one result.
Namespace Core.Calcs
Public Class InveseResult

    Public Property Distance As Double
    Public Property Azimuth As Double
    Public Property VerticalAngle As Double

End Class
End Namespace
