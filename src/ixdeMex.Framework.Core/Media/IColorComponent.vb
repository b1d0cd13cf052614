' Exposes one read-only ArgbColor for a component that carries a color.
Namespace Media

    Public Interface IColorComponent

        ReadOnly Property Color As ArgbColor

    End Interface


End Namespace
