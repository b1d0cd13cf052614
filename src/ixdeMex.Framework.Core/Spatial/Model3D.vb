' A 3D model with change-notifying properties, a World transform, bounds, instance matrices and a
' collection of meshes. The constructor subscribes to the model's own Bounds changes and
' recomputes WorldBounds as Bounds transformed by World. It also subscribes to the Meshes
' collection: each inserted mesh gets its Model set to this model, and each removed mesh has it
' cleared. HitTest skips models that are hidden or not hit-testable and rejects rays that miss a
' valid WorldBounds. Otherwise it asks every mesh to test the ray, and each mesh adds its own hits
' to the shared list.
Imports System.Collections.Generic
Imports ixdeMex.Framework.Core.Collections
Imports ixdeMex.Framework.Core.MVVM

Namespace Spatial
Public Class Model3D
    Inherits NotificationObject


    Public Sub New()
        ' WorldBounds is recomputed only when Bounds changes, using World as it stands at that
        ' moment.
        Me.WhenPropertyValueChanged(Function(x As Model3D) x.Bounds).Subscribe(AddressOf OnBoundsChanged)
        ' The link is set before insertion, so a mesh already points at this model when it enters
        ' the collection. It is cleared after removal, once the mesh has left.
        Meshes.WhenBeforeInsertItem.Subscribe(AddressOf OnBeforeMeshInsert)
        Meshes.WhenAfterRemoveItem.Subscribe(AddressOf OnAfterMeshRemove)
    End Sub


    ''' <summary>
    ''' The initializer runs once per instance, so each model gets a new GUID string that then stays
    ''' fixed.
    ''' </summary>
    Public ReadOnly Property ID As String = Guid.NewGuid().ToString()

    Private _Name As String
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            Me.SetValue(_Name, value, Nothing, "Name", False)
        End Set
    End Property

    Private _DisplayLabel As Boolean
    Public Property DisplayLabel As Boolean
        Get
            Return _DisplayLabel
        End Get
        Set(value As Boolean)
            Me.SetValue(_DisplayLabel, value, Nothing, "DisplayLabel", False)
        End Set
    End Property

    Private _World As Matrix3D = Matrix3D.Identity
    Public Property World As Matrix3D
        Get
            Return _World
        End Get
        Set
            Me.SetValue(_World, value, Nothing, "World", False)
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

    Private _WorldBounds As BoundingBox3D
    Public Property WorldBounds As BoundingBox3D
        Get
            Return _WorldBounds
        End Get
        Private Set(value As BoundingBox3D)
            ' The setter is private, so only OnBoundsChanged assigns this property.
            Me.SetValue(_WorldBounds, value, Nothing, "WorldBounds", False)
        End Set
    End Property

    Private ReadOnly _Instances As BindableCollection(Of Matrix3D) = New BindableCollection(Of Matrix3D)
    Public ReadOnly Property Instances As BindableCollection(Of Matrix3D)
        Get
            Return _Instances
        End Get
    End Property


    Private ReadOnly _Meshes As BindableCollection(Of ModelMesh3D) = New BindableCollection(Of ModelMesh3D)
    Public ReadOnly Property Meshes As BindableCollection(Of ModelMesh3D)
        Get
            Return _Meshes
        End Get
    End Property

    Private _IsVisible As Boolean = True
    Public Property IsVisible As Boolean
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            Me.SetValue(_IsVisible, value, Nothing, "IsVisible", False)
        End Set
    End Property

    Private _IsHitTestVisible As Boolean = True
    Public Property IsHitTestVisible As Boolean
        Get
            Return _IsHitTestVisible
        End Get
        Set(value As Boolean)
            Me.SetValue(_IsHitTestVisible, value, Nothing, "IsHitTestVisible", False)
        End Set
    End Property


    Public Sub SetRenderTechnique(technique As RenderTechnique3D)
        For Each mesh In Meshes
            mesh.RenderTechnique = technique
        Next

        ' The notification is raised after the loop, once every mesh already carries the new
        ' technique.
        CType(Me, IBindableObject).RaisePropertyChanged("RenderTechnique")
    End Sub


    Public Function HitTest(rayWorldSpace As Ray3D, hits As List(Of HitTestResult3D)) As Boolean
        ' A model that is hidden or not hit-testable returns False without touching the hits list.
        If Not IsVisible OrElse Not IsHitTestVisible Then Return False

        ' The bounds rejection applies only when WorldBounds is valid. An invalid box falls
        ' through to the per-mesh tests.
        If WorldBounds.IsValid AndAlso Not rayWorldSpace.Intersects(WorldBounds) Then
            Return False
        End If

        ' Count tests every mesh instead of stopping at the first hit, so all meshes add their
        ' hits. For example, meshes that return False, True and True give a count of 2 and a
        ' result of True.
        Dim anyMeshHit As Boolean = Meshes.Select(Function(x) x.HitTest(rayWorldSpace, hits)).Count(Function(isHit) isHit) > 0
        Return anyMeshHit
    End Function

#Region "PRIVATE METHODS"
    ''' <summary>
    ''' theBounds is the new Bounds value delivered by the subscription that the constructor sets
    ''' up.
    ''' </summary>
    Private Sub OnBoundsChanged(ByVal theBounds As BoundingBox3D)
        Dim resultWorldBounds = theBounds.Transform(World)
        WorldBounds = resultWorldBounds
    End Sub

    Private Sub OnBeforeMeshInsert(ByVal theMesh As ModelMesh3D)
        ' ModelMesh3D.Model has a Friend setter. These two handlers keep that link in step with
        ' the Meshes collection.
        theMesh.Model = Me
    End Sub

    Private Sub OnAfterMeshRemove(ByVal theMesh As ModelMesh3D)
        theMesh.Model = Nothing
    End Sub
#End Region
End Class
End Namespace
