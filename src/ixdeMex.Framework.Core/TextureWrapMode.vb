''' <summary>
''' Texture wrap choices: wrap, clamp, mirror and decal.
''' </summary>
Public Enum TextureWrapMode

    Wrap
    Clamp
    Mirror
    Decal

End Enum
