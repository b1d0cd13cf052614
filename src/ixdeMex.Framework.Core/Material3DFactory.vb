''' <summary>
''' Supplies ready-made Material3D presets for 3D lighting, each exposed as a shared read-only
''' property whose getter builds a new material with a name, ambient, diffuse, specular and emissive
''' colours and a shininess value. Colours are mostly given as four 0–1 Single components through
''' ArgbColor.FromColor4; for the diffuse of two presets they are given as three bytes through the
''' ArgbColor constructor. Shininess is mostly written as a fraction multiplied by 128, so a
''' fraction of 0.1 yields 12.8. The class has no fields, so the getters share no state and can be
''' read in any order and any number of times.
''' </summary>
Public NotInheritable Class Material3DFactory

    ''' <summary>
    ''' Private constructor: together with NotInheritable it stops the class from being created or
    ''' derived, so the shared properties can only be reached through the type name.
    ''' </summary>
    Private Sub New()
    End Sub

#Region "Color Material"

    ' http://www.oreillynet.com/onjava/blog/2007/05/convert_colors_to_material_co.html

    Public Shared ReadOnly Property Red() As Material3D
        Get
            ' Each read runs New again instead of returning a stored instance, so edits a caller
            ' makes to the returned material never show up in a later read. Like the other plain
            ' colour presets, ambient is a 0.1 grey and specular is 0.15F * 0.15F = 0.0225 per
            ' channel. Emissive is zero with a fourth argument of 1.0F, and shininess is 0.1F *
            ' 128F = 12.8. Only the name and the diffuse colour differ between these presets.
            Return New Material3D() With {
                .Name = "Red", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(1.0F, 0, 0, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Blue() As Material3D
        Get
            ' Differs from Red only in name and diffuse, which puts 1.0F in the third of the four
            ' FromColor4 arguments rather than the first.
            Return New Material3D() With {
                .Name = "Blue", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0, 0, 1.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Green() As Material3D
        Get
            ' Diffuse puts 1.0F in the second argument; with Red and Blue this completes the
            ' presets built only from whole 0 and 1 diffuse values.
            Return New Material3D() With {
                .Name = "Green", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0, 1.0F, 0, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Orange() As Material3D
        Get
            ' Diffuse is written as byte-scale values divided by 255, so every argument stays in
            ' the 0–1 range the other FromColor4 calls use: 253/255 ≈ 0.992 and 131/255 ≈ 0.514,
            ' with 0 in the third channel.
            Return New Material3D() With {
                .Name = "Orange", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(253.0F / 255.0F, 131.0F / 255.0F, 0, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property BlanchedAlmond() As Material3D
        Get
            ' Diffuse is built with the three-byte ArgbColor constructor instead of FromColor4, so
            ' its channels are given on the 0–255 scale (255, 235, 205). Its fourth component is
            ' whatever that constructor sets. The other colours keep the shared preset values.
            Return New Material3D() With {
                .Name = "BlanchedAlmond", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = New Core.Media.ArgbColor(CByte(255), CByte(235), CByte(205)), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Bisque() As Material3D
        Get
            ' Like BlanchedAlmond, diffuse comes from the byte constructor, here 255, 228, 196;
            ' the CByte casts pass the literals as Byte values rather than Integer.
            Return New Material3D() With {
                .Name = "Bisque", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = New Core.Media.ArgbColor(CByte(255), CByte(228), CByte(196)), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Yellow() As Material3D
        Get
            ' Diffuse combines a full first channel with 246/255 ≈ 0.965 in the second and 0 in
            ' the third.
            Return New Material3D() With {
                .Name = "Yellow", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(1.0F, 246.0F / 255.0F, 0, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Indigo() As Material3D
        Get
            ' Diffuse has 25/255 ≈ 0.098 and 117/255 ≈ 0.459 in the first and third channels.
            ' Ambient and specular stay at the shared 0.1 and 0.0225 levels however dark the
            ' diffuse is.
            Return New Material3D() With {
                .Name = "Indigo", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(25.0F / 255.0F, 0, 117.0F / 255.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Violet() As Material3D
        Get
            ' Diffuse pairs 162/255 ≈ 0.635 in the first channel with a full 1.0F in the third.
            Return New Material3D() With {
                .Name = "Violet", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(162.0F / 255.0F, 0, 1.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property White() As Material3D
        Get
            ' Diffuse is 253/255 ≈ 0.992 on every channel, just below 1.0, and the other colours
            ' keep the shared preset values; PureWhite is the variant that uses exact 1.0 values.
            Return New Material3D() With {
                .Name = "White", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(253.0F / 255.0F, 253.0F / 255.0F, 253.0F / 255.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    ''' <summary>
    ''' The only preset in the Color Material region that departs from the shared ambient, specular
    ''' and shininess values.
    ''' </summary>
    Public Shared ReadOnly Property PureWhite() As Material3D
        Get
            ' Ambient and diffuse are 1.0F on all four arguments, and specular is zero. Shininess
            ' is the Integer product 1000 * 1000 = 1,000,000, which fits in Integer before it is
            ' assigned. That is far above the 0–128 range the fraction-times-128 values of the
            ' other presets fall in.
            Return New Material3D() With {
                .Name = "PureWhite", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(1.0F, 1.0F, 1.0F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(1.0F, 1.0F, 1.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 1000 * 1000}
        End Get
    End Property

    Public Shared ReadOnly Property Black() As Material3D
        Get
            ' Diffuse is zero on the first three channels, but ambient (0.1) and specular (0.0225)
            ' keep the same nonzero values as the other colour presets.
            Return New Material3D() With {
                .Name = "Black", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Gray() As Material3D
        Get
            ' Diffuse is 65/255 ≈ 0.255 per channel. The grey presets differ only in this value,
            ' which rises through MediumGray (116/255 ≈ 0.455) to LightGray (174/255 ≈ 0.682).
            Return New Material3D() With {
                .Name = "Gray", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(65.0F / 255.0F, 65.0F / 255.0F, 65.0F / 255.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property MediumGray() As Material3D
        Get
            ' Changing a grey's 255-based numerator alters only its diffuse brightness; ambient
            ' and specular stay fixed across the whole region.
            Return New Material3D() With {
                .Name = "MediumGray", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(116.0F / 255.0F, 116.0F / 255.0F, 116.0F / 255.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property LightGray() As Material3D
        Get
            Return New Material3D() With {
                .Name = "LightGray", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.1F, 0.1F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(174.0F / 255.0F, 174.0F / 255.0F, 174.0F / 255.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.15F * 0.15F, 0.15F * 0.15F, 0.15F * 0.15F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

#End Region

#Region "Color Material Shininess"

    Public Shared ReadOnly Property Glass() As Material3D
        Get
            ' Differs from the plain colour presets in three places: ambient is zero, specular is
            ' a strong 0.9 per channel, and shininess is higher. The factor 0.75 has no F suffix,
            ' so it is a Double and 0.75 * 128F is evaluated in Double as 96.0. Diffuse is 150/255
            ' ≈ 0.588, 171/255 ≈ 0.671 and 186/255 ≈ 0.729.
            Return New Material3D() With {
                .Name = "Glass", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(150.0F / 255.0F, 171.0F / 255.0F, 186.0F / 255.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.9F, 0.9F, 0.9F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                .Shininess = 0.75 * 128F}
        End Get
    End Property

#End Region

#Region "Material from artistic world"

    ' ambient -> ambiant factor. (dark color)
    ' diffuse -> primary color
    ' specular -> secondary color, usually bright and saturated version of primary color
    ' emission -> R,G,B components of emission; 3 floats

    Public Shared ReadOnly Property Brass() As Material3D
        Get
            ' Each metal preset uses its own ambient, diffuse and specular colours instead of the
            ' shared 0.1 and 0.0225 levels. Its emissive colour is zero on all four arguments,
            ' including the fourth, which the plain colour presets set to 1.0F. Shininess is
            ' 0.21794872F * 128F ≈ 27.9.
            Return New Material3D() With {
                .Name = "Brass", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.329412F, 0.223529F, 0.027451F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.780392F, 0.568627F, 0.113725F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.992157F, 0.941176F, 0.807843F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.21794872F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Bronze() As Material3D
        Get
            ' Shininess is 0.2F * 128F = 25.6. Compared with PolishedBronze, the diffuse is
            ' brighter (0.714 vs 0.4 in the first channel), while specular and shininess are
            ' lower.
            Return New Material3D() With {
                .Name = "Bronze", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.2125F, 0.1275F, 0.054F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.714F, 0.4284F, 0.18144F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.393548F, 0.271906F, 0.166721F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.2F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property PolishedBronze() As Material3D
        Get
            ' Shininess is 0.6F * 128F = 76.8, three times Bronze's 25.6. The first-channel
            ' ambient, diffuse and specular (0.25, 0.4, 0.774597) and the shininess match Chrome
            ' exactly; only the second and third channels fall off.
            Return New Material3D() With {
                .Name = "PolishedBronze", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.25F, 0.148F, 0.06475F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.4F, 0.2368F, 0.1036F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.774597F, 0.458561F, 0.200621F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.6F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Chrome() As Material3D
        Get
            ' Each colour repeats one value across its three channels, giving a neutral material:
            ' ambient 0.25, diffuse 0.4 and specular 0.774597, so specular is almost double the
            ' diffuse.
            Return New Material3D() With {
                .Name = "Chrome", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.25F, 0.25F, 0.25F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.4F, 0.4F, 0.4F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.774597F, 0.774597F, 0.774597F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.6F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Copper() As Material3D
        Get
            ' Shininess is 0.1F * 128F = 12.8, the lowest of the metals apart from Pewter's ≈
            ' 9.85. Specular (0.256777 in the first channel) sits well below diffuse (0.7038).
            Return New Material3D() With {
                .Name = "Copper", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.19125F, 0.0735F, 0.0225F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.7038F, 0.27048F, 0.0828F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.256777F, 0.137622F, 0.086014F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.1F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property PolishedCopper() As Material3D
        Get
            ' Shininess is 0.4F * 128F = 51.2, four times Copper's 12.8, and specular (0.580594)
            ' now slightly exceeds diffuse (0.5508) in the first channel.
            Return New Material3D() With {
                .Name = "PolishedCopper", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.2295F, 0.08825F, 0.0275F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.5508F, 0.2118F, 0.066F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.580594F, 0.223257F, 0.0695701F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.4F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Gold() As Material3D
        Get
            ' Shininess is 0.4F * 128F = 51.2, the same value as PolishedCopper and Silver.
            Return New Material3D() With {
                .Name = "Gold", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.24725F, 0.1995F, 0.0745F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.75164F, 0.60648F, 0.22648F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.628281F, 0.555802F, 0.366065F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.4F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property PolishedGold() As Material3D
        Get
            ' Shares Gold's first ambient channel (0.24725) but roughly halves the diffuse
            ' (0.75164 to 0.34615). Specular and shininess are raised, the latter to 0.65F * 128F
            ' = 83.2.
            Return New Material3D() With {
                .Name = "PolishedGold", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.24725F, 0.2245F, 0.0645F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.34615F, 0.3143F, 0.0903F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.797357F, 0.723991F, 0.208006F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.65F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Pewter() As Material3D
        Get
            ' The only metal given in 255-based fractions: for example, ambient starts at 27/255 ≈
            ' 0.106 and the third specular channel is 133/255 ≈ 0.522. Shininess 0.07692308F *
            ' 128F ≈ 9.85 is the lowest in the metal region.
            Return New Material3D() With {
                .Name = "Pewter", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(27.0F / 255.0F, 15.0F / 255.0F, 29.0F / 255.0F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(109.0F / 255.0F, 120.0F / 255.0F, 138.0F / 255.0F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(85.0F / 255.0F, 85.0F / 255.0F, 133.0F / 255.0F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.07692308F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property Silver() As Material3D
        Get
            ' Neutral like Chrome, with diffuse 0.50754 and specular 0.508273 nearly equal per
            ' channel; shininess is 0.4F * 128F = 51.2.
            Return New Material3D() With {
                .Name = "Silver", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.19225F, 0.19225F, 0.19225F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.50754F, 0.50754F, 0.50754F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.508273F, 0.508273F, 0.508273F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.4F * 128F}
        End Get
    End Property

    Public Shared ReadOnly Property PolishedSilver() As Material3D
        Get
            ' Diffuse is lower than Silver's (0.2775 vs 0.50754), but specular is higher
            ' (0.773911) and shininess is the highest of the metals, 0.7F * 128F = 89.6.
            Return New Material3D() With {
                .Name = "PolishedSilver", _
                .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.23125F, 0.23125F, 0.23125F, 1.0F), _
                .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.2775F, 0.2775F, 0.2775F, 1.0F), _
                .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.773911F, 0.773911F, 0.773911F, 1.0F), _
                .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                .Shininess = 0.7F * 128F}
        End Get
    End Property

#End Region

#Region "Material - Reference from http://www.gamedev.net/reference/articles/article1985.asp"

        Public Shared ReadOnly Property Emerald() As Material3D
            Get
                ' The gem presets put a value below 1.0 in the fourth FromColor4 argument of
                ' ambient, diffuse and specular alike, here 0.55, while emissive stays zero on all
                ' four arguments. Shininess is 0.6F * 128.0F = 76.8.
                Return New Material3D() With {
                    .Name = "Emerald", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.0215F, 0.1745F, 0.0215F, 0.55F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.07568F, 0.61424F, 0.07568F, 0.55F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.633F, 0.727811F, 0.633F, 0.55F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                    .Shininess = 0.6F * 128.0F}
            End Get
        End Property

        Public Shared ReadOnly Property Jade() As Material3D
            Get
                ' The fourth argument is 0.95 on the lit colours. Specular is a neutral 0.316228
                ' on each channel, and shininess is 0.1F * 128.0F = 12.8.
                Return New Material3D() With {
                    .Name = "Jade", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.135F, 0.2225F, 0.1575F, 0.95F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.54F, 0.89F, 0.63F, 0.95F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.316228F, 0.316228F, 0.316228F, 0.95F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                    .Shininess = 0.1F * 128.0F}
            End Get
        End Property

        Public Shared ReadOnly Property Obsidian() As Material3D
            Get
                ' The fourth argument is 0.82. The colours are dark and nearly neutral (diffuse
                ' 0.18275, 0.17, 0.22525), and shininess is 0.3F * 128.0F = 38.4.
                Return New Material3D() With {
                    .Name = "Obsidian", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.05375F, 0.05F, 0.06625F, 0.82F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.18275F, 0.17F, 0.22525F, 0.82F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.332741F, 0.328634F, 0.346435F, 0.82F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                    .Shininess = 0.3F * 128.0F}
            End Get
        End Property

        Public Shared ReadOnly Property Pearl() As Material3D
            Get
                ' The fourth argument is 0.922, and diffuse has a full 1.0F first channel.
                ' Shininess 0.088F * 128.0F = 11.264; only BlackRubber's 10 is lower in this
                ' region.
                Return New Material3D() With {
                    .Name = "Pearl", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.25F, 0.20725F, 0.20725F, 0.922F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(1.0F, 0.829F, 0.829F, 0.922F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.296648F, 0.296648F, 0.296648F, 0.922F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                    .Shininess = 0.088F * 128.0F}
            End Get
        End Property

        Public Shared ReadOnly Property Ruby() As Material3D
            Get
                ' Mirrors Emerald, with the same 0.55 fourth argument and 76.8 shininess. Its
                ' dominant diffuse value 0.61424 sits in the first channel, where Emerald has it
                ' in the second.
                Return New Material3D() With {
                    .Name = "Ruby", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1745F, 0.01175F, 0.01175F, 0.55F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.61424F, 0.04136F, 0.04136F, 0.55F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.727811F, 0.626959F, 0.626959F, 0.55F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                    .Shininess = 0.6F * 128.0F}
            End Get
        End Property

        Public Shared ReadOnly Property Turquoise() As Material3D
            Get
                ' The fourth argument is 0.8. Specular (≈ 0.3 per channel) is far below the
                ' diffuse second channel of 0.74151, and shininess 0.1F * 128.0F = 12.8 matches
                ' Jade.
                Return New Material3D() With {
                    .Name = "Turquoise", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.1F, 0.18725F, 0.1745F, 0.8F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.396F, 0.74151F, 0.69102F, 0.8F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.297254F, 0.30829F, 0.306678F, 0.8F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                    .Shininess = 0.1F * 128.0F}
            End Get
        End Property

        Public Shared ReadOnly Property BlackPlastic() As Material3D
            Get
                ' Returns to a fourth argument of 1.0F on the lit colours. Ambient is zero and
                ' diffuse only 0.01, so the 0.5 specular is the largest colour term; shininess is
                ' 0.25F * 128.0F = 32.
                Return New Material3D() With {
                    .Name = "BlackPlastic", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.01F, 0.01F, 0.01F, 1.0F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.5F, 0.5F, 0.5F, 1.0F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                    .Shininess = 0.25F * 128.0F}
            End Get
        End Property

        Public Shared ReadOnly Property BlackRubber() As Material3D
            Get
                ' Shininess 0.078125F * 128.0F works out to exactly 10, since 0.078125 is 10/128.
                ' Specular 0.4 is lower than BlackPlastic's 0.5, and ambient is 0.02 rather than
                ' zero.
                Return New Material3D() With {
                    .Name = "BlackRubber", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.02F, 0.02F, 0.02F, 1.0F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.01F, 0.01F, 0.01F, 1.0F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0.4F, 0.4F, 0.4F, 1.0F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 0), _
                    .Shininess = 0.078125F * 128.0F}
            End Get
        End Property

#End Region

#Region "Material default for vrml "

        ' just to keep the default View and to create a consistent vrml file, compare to local system (autocad)
        Public Shared ReadOnly Property DefaultVRML() As Material3D
            Get
                ' A neutral material with ambient 0.2, diffuse 0.8 and no specular. Emissive is
                ' zero with a fourth argument of 1.0F, as in the colour presets, rather than the 0
                ' used by the metals and gems. Shininess is 0.2F * 128.0F = 25.6.
                Return New Material3D() With {
                    .Name = "DefaultVRML", _
                    .ColorAmbient = Core.Media.ArgbColor.FromColor4(0.2F, 0.2F, 0.2F, 1.0F), _
                    .ColorDiffuse = Core.Media.ArgbColor.FromColor4(0.8F, 0.8F, 0.8F, 1.0F), _
                    .ColorSpecular = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                    .ColorEmissive = Core.Media.ArgbColor.FromColor4(0, 0, 0, 1.0F), _
                    .Shininess = 0.2F * 128.0F}
            End Get
        End Property

#End Region

End Class
