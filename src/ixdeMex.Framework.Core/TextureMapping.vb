''' <summary>
''' Texture coordinate mapping kinds: from UV, sphere, cylinder, box, plane, or unknown.
''' </summary>
Public Enum TextureMapping

    FromUV
    Sphere
    Cylinder
    Box
    Plane
    Unknown

End Enum
