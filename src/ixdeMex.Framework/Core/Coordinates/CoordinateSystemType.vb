' Names three kinds of coordinate system; Geodetic is 0, so an unset value reads as Geodetic.
Namespace Core.Coordinates

    Public Enum CoordinateSystemType
        Geodetic = 0
        Grid = 1
        Local = 2
    End Enum

End Namespace
