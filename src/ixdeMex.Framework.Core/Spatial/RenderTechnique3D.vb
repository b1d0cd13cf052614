Imports System
Imports Microsoft.VisualBasic

Namespace Spatial

    ''' <summary>
    ''' represents rendering technique for a given 3D object
    ''' </summary>
    Public Enum RenderTechnique3D

        ''' <summary>
        ''' Blinn is the zero value, so an unset field selects Blinn.
        ''' </summary>
        Blinn
        Color
        DiffuseMap
        Normals
        PerturbedNormals
        Phong
        Positions
        Tangents
        TextureCoordinates
        Wireframe

    End Enum

End Namespace
