''' <summary>
''' How a material is shaded; None leaves it to the renderer.
''' </summary>
Public Enum ShadingMode

    None
    Flat
    Gouraud
    Phong

End Enum
