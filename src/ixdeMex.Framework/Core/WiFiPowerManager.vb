' Declares WiFiPowerManager, an attribute class with no members, usable as a bare marker.
Namespace Core
    Public Class WiFiPowerManager
        Inherits Attribute
    End Class
End Namespace
