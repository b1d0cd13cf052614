' Declares GPSUnit, an attribute class with no members, usable as a bare marker.
Namespace Core
    Public Class GPSUnit
        Inherits Attribute
    End Class
End Namespace
