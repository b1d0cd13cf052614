' Holds an icon as an untyped Object, so any representation fits.
Namespace MVVM

    Public Interface IIcon

        Property Icon As Object

    End Interface

End Namespace
