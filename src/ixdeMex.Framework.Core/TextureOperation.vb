''' <summary>
''' Operations for combining texture values, including smooth and signed addition.
''' </summary>
Public Enum TextureOperation

    Multiply
    Add
    Subtract
    Divide
    SmoothAdd
    SignedAdd

End Enum
