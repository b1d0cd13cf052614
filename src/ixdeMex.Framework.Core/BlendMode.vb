''' <summary>
''' Two blending choices: the default one and additive blending.
''' </summary>
Public Enum BlendMode

    [Default]
    Additive

End Enum
