' Declares TotalStation, an attribute class with no members, usable as a bare marker.
Namespace Core
    Public Class TotalStation
        Inherits Attribute
    End Class
End Namespace
