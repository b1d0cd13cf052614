Imports ixdeMex.Framework.Core.Media

Public Class Material3D
    ''' <summary>
    ''' Sets starting values for the shading inputs. IsTwoSided, IsWireFrameEnabled and all ten
    ''' texture slots keep their type defaults (False and Nothing), so a new material is
    ''' single-sided, not wireframe and untextured.
    ''' </summary>
    Public Sub New()
        Me.Name = String.Empty
        ' The brackets escape Default, which is a Visual Basic keyword, so it can serve as an enum
        ' member name.
        Me.BlendMode = BlendMode.[Default]
        Me.ShadingMode = ShadingMode.None
        Me.BumpScaling = 0.0F
        ' Ambient starts as a dim opaque grey, with each colour channel at 0.2 and alpha at 1. The
        ' other non-diffuse colours start as black.
        Me.ColorAmbient = ArgbColor.FromColor4(0.2F, 0.2F, 0.2F, 1.0F)
        Me.ColorDiffuse = ArgbColor.White
        Me.ColorEmissive = ArgbColor.Black
        Me.ColorReflective = ArgbColor.Black
        Me.ColorSpecular = ArgbColor.Black
        Me.ColorTransparent = ArgbColor.Black
        ' Opacity at 1 and ShininessStrength at 1 are the only scalar defaults set above zero.
        Me.Opacity = 1.0F
        Me.Reflectivity = 0.0F
        Me.Shininess = 0.0F
        Me.ShininessStrength = 1.0F
    End Sub

    Public Property Name() As String
    Public Property BlendMode() As BlendMode
    Public Property ShadingMode() As ShadingMode
    Public Property BumpScaling() As Single
    Public Property ColorAmbient() As ArgbColor
    Public Property ColorDiffuse() As ArgbColor
    Public Property ColorEmissive() As ArgbColor
    Public Property ColorReflective() As ArgbColor
    Public Property ColorSpecular() As ArgbColor
    Public Property ColorTransparent() As ArgbColor
    Public Property IsTwoSided() As Boolean
    Public Property IsWireFrameEnabled() As Boolean
    Public Property Opacity() As Single
    Public Property Reflectivity() As Single
    Public Property Shininess() As Single
    Public Property ShininessStrength() As Single
    Public Property TextureAmbient() As MaterialTexture3D
    Public Property TextureDiffuse() As MaterialTexture3D
    Public Property TextureDisplacement() As MaterialTexture3D
    Public Property TextureEmissive() As MaterialTexture3D
    Public Property TextureHeight() As MaterialTexture3D
    Public Property TextureLightMap() As MaterialTexture3D
    Public Property TextureNormal() As MaterialTexture3D
    Public Property TextureOpacity() As MaterialTexture3D
    Public Property TextureReflection() As MaterialTexture3D
    Public Property TextureSpecular() As MaterialTexture3D

    ''' <summary>
    ''' The copy is built through the parameterless constructor, so those defaults run first. The
    ''' initializer then overwrites all 26 properties with this instance's values. Any property
    ''' added to the class must also be listed here, or the copy keeps the constructor's default
    ''' instead of this instance's value.
    ''' </summary>
    Public Function Clone() As Material3D
        Return New Material3D() With _
{
.Name = Me.Name,
.BlendMode = Me.BlendMode,
.ShadingMode = Me.ShadingMode,
.BumpScaling = Me.BumpScaling,
.ColorAmbient = Me.ColorAmbient,
.ColorDiffuse = Me.ColorDiffuse,
.ColorEmissive = Me.ColorEmissive,
.ColorReflective = Me.ColorReflective,
.ColorSpecular = Me.ColorSpecular,
.ColorTransparent = Me.ColorTransparent,
.IsTwoSided = Me.IsTwoSided,
.IsWireFrameEnabled = Me.IsWireFrameEnabled,
.Opacity = Me.Opacity,
.Reflectivity = Me.Reflectivity,
.Shininess = Me.Shininess,
.ShininessStrength = Me.ShininessStrength,
.TextureAmbient = Me.TextureAmbient,
.TextureDiffuse = Me.TextureDiffuse,
.TextureDisplacement = Me.TextureDisplacement,
.TextureEmissive = Me.TextureEmissive,
.TextureHeight = Me.TextureHeight,
.TextureLightMap = Me.TextureLightMap,
.TextureNormal = Me.TextureNormal,
.TextureOpacity = Me.TextureOpacity,
.TextureReflection = Me.TextureReflection,
.TextureSpecular = Me.TextureSpecular
}
    End Function
End Class
