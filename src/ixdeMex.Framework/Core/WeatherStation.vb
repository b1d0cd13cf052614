' Declares WeatherStation, an attribute class with no members, usable as a bare marker.
Namespace Core

    Public Class WeatherStation
        Inherits Attribute
    End Class
End Namespace
