' Selects the UTM hemisphere; North is 0, so an unset value reads as North.
Namespace Core.Coordinates

    Public Enum UTMHemisphere
        North = 0
        South = 1
    End Enum

End Namespace
