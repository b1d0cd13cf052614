''' <summary>
''' This is a plain settings holder with no validation. Until set, the numeric and enum properties
''' are zero and TextureData is Nothing. TextureIndex and UVIndex are not range-checked against the
''' textures or channels actually present.
''' </summary>
Public Class MaterialTexture3D

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Specifies the blend factor.
    ''' </summary>
    Public Property BlendFactor() As Single

    ''' <summary>
    ''' Defines the texture mapping mode.
    ''' </summary>
    Public Property Mapping() As TextureMapping

    ''' <summary>
    ''' Defines the texture blend operation.
    ''' </summary>
    Public Property Operation() As TextureOperation

    ''' <summary>
    ''' Index of the texture.
    ''' </summary>
    ''' <remarks>Index specifies which of the textures is to be used if multiple textures are defined.</remarks>
    Public Property TextureIndex() As Integer

    ''' <summary>
    ''' Defines the texture type.
    ''' </summary>
    Public Property TextureType() As TextureType

    ''' <summary>
    ''' Specifies the UV-channel to be used.
    ''' </summary>
    Public Property UVIndex() As Integer

    ''' <summary>
    ''' Defines the texture wrap mode of the first axis.
    ''' </summary>
    Public Property WrapModeU() As TextureWrapMode

    ''' <summary>
    ''' Defines the texture wrap mode of the second axis.
    ''' </summary>
    Public Property WrapModeV() As TextureWrapMode

    ''' <summary>
    ''' Data if file needs to be loaded by stream (i.e. .dylib extension)
    ''' </summary>
    Public Property TextureData() As Byte()

End Class
