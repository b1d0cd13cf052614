''' <summary>
''' What a material texture is used for, one for each texture of Material3D.
''' </summary>
Public Enum TextureType

    None
    Ambient
    Diffuse
    Displacement
    Emissive
    Height
    LightMap
    Normal
    Opacity
    Reflection
    Specular
    Unknown

End Enum
