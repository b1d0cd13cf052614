' A mesh that can belong to a Model3D. It holds vertex and index arrays, a primitive count, a
' material, a transform, bounds and a render technique, and defaults to triangle-list topology.
' Model, Transform, Bounds and RenderTechnique raise change notifications through SetValue.
' Vertices, Indices, PrimitiveCount, Material and VertexType are plain auto-properties that raise
' no notification when changed.
Imports System.Collections.Generic
Imports ixdeMex.Framework.Core.MVVM

Namespace Spatial
Public Class ModelMesh3D
    Inherits NotificationObject
    Implements IHitTestable3D


    Public Sub New()
        Me.VertexType = Core.VertexType.TriangleList
    End Sub

    Private _Model As Model3D
    Public Property Model As Model3D
        Get
            Return _Model
        End Get
        Friend Set(value As Model3D)
            ' The setter is Friend, so code outside this assembly cannot set it. Model3D assigns
            ' it as meshes enter and leave its collection.
            Me.SetValue(_Model, value, Nothing, "Model", False)
        End Set
    End Property

    Private _Transform As Matrix3D = Matrix3D.Identity
    Public Property Transform As Matrix3D
        Get
            Return _Transform
        End Get
        Set(value As Matrix3D)
            Me.SetValue(_Transform, value, Nothing, "Transform", False)
        End Set
    End Property


    Private _Bounds As BoundingBox3D
    Public Property Bounds As BoundingBox3D
        Get
            Return _Bounds
        End Get
        Set
            Me.SetValue(_Bounds, value, Nothing, "Bounds", False)
        End Set
    End Property

    ''' <summary>
    ''' Phong until changed, either for this mesh alone or for all meshes of a model through
    ''' Model3D.SetRenderTechnique.
    ''' </summary>
    Private _RenderTechnique As RenderTechnique3D = RenderTechnique3D.Phong
    Public Property RenderTechnique As RenderTechnique3D
        Get
            Return _RenderTechnique
        End Get
        Set
            Me.SetValue(_RenderTechnique, value, Nothing, "RenderTechnique", False)
        End Set
    End Property

    Public Property Vertices As ModelVertex3D()
    Public Property Indices As UInt32()

    Public ReadOnly Property HasIndices As Boolean
        Get
            ' True whenever Indices is set, even to an empty array.
            Return Me.Indices IsNot Nothing
        End Get
    End Property

    Public Property PrimitiveCount As Integer

    Public Property Material As Material3D

    Public Property VertexType As VertexType

    Public Function HitTest(rayWorldSpace As Ray3D, results As List(Of HitTestResult3D)) As Boolean Implements IHitTestable3D.HitTest
        Return Nothing
    End Function
End Class
End Namespace
