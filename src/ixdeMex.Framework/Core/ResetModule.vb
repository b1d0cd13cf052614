' Declares ResetModule, an attribute class with no members, usable as a bare marker.
Namespace Core
    Public Class ResetModule
        Inherits Attribute
    End Class
End Namespace
