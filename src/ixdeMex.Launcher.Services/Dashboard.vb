' Defines the Dashboard entity and its NHibernate by-code mapping to the Dashboards table. Tiles
' and smart searches are mapped as one-to-many bags joined through a DashboardID column. Both bags
' cascade every operation and delete orphans, so saving or deleting a dashboard carries its
' children with it. They are also inverse, so the link column is written from the child side.
' Members are Overridable so NHibernate can subclass the entity for lazy-loading proxies.
Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist

Namespace ixdeMex.Launcher.Services
Public Class Dashboard
    Private _ID As Long
    Public Overridable Property ID As Long
        Get
            Return _ID
        End Get
        Set(ByVal value As Long)
            _ID = value
        End Set
    End Property

    Private _Name As String
    Public Overridable Property Name As String
        Get
            Return _Name
        End Get
        Set(ByVal value As String)
            _Name = value
        End Set
    End Property

    Private _Order As Integer
    Public Overridable Property Order As Integer
        Get
            Return _Order
        End Get
        Set(ByVal value As Integer)
            _Order = value
        End Set
    End Property

    Private _Tiles As IList(Of DashboardTile)
    Public Overridable Property Tiles As IList(Of DashboardTile)
        Get
            Return _Tiles
        End Get
        Set(ByVal value As IList(Of DashboardTile))
            _Tiles = value
        End Set
    End Property

    Private _SmartSearches As IList(Of DashboardSmartSearch)
    Public Overridable Property SmartSearches As IList(Of DashboardSmartSearch)
        Get
            Return _SmartSearches
        End Get
        Set(ByVal value As IList(Of DashboardSmartSearch))
            _SmartSearches = value
        End Set
    End Property

    Public Sub New()
        ' Starting with empty lists means a new dashboard never has Nothing collections, so
        ' callers can add children before the first save.
        Tiles = New List(Of DashboardTile)
        SmartSearches = New List(Of DashboardSmartSearch)
    End Sub
End Class

Public Class DashboardMapping
    Inherits ClassMapping(Of Dashboard)

    Public Sub New()

        Table("Dashboards")
        ' With the identity generator the database assigns the ID on insert, so the value is only
        ' meaningful after saving.
        Id(Function(x) x.ID, Sub(x) x.Generator(Generators.Identity))
        [Property](Function(x) x.Name)
        [Property](Function(x) x.Order)
        Bag(Of DashboardTile)(Function(x As Dashboard) x.Tiles,
            Sub(x)
                x.Key(Sub(key) key.Column("DashboardID"))
                ' DeleteOrphans removes a tile's row at flush once the tile is taken out of this
                ' list, not just its link.
                x.Cascade(Cascade.All Or Cascade.DeleteOrphans)
                ' Because the bag is inverse, this side writes no DashboardID, so each tile's own
                ' mapping must set that column.
                x.Inverse(True)
            End Sub,
            Sub(y) y.OneToMany())
        ' Smart searches get the same key, cascade and inverse settings as tiles, so the same
        ' ownership rules apply.
        Bag(Of DashboardSmartSearch)(Function(x As Dashboard) x.SmartSearches,
            Sub(x)
                x.Key(Sub(key) key.Column("DashboardID"))
                x.Cascade(Cascade.All Or Cascade.DeleteOrphans)
                x.Inverse(True)
            End Sub,
            Sub(y) y.OneToMany())
    End Sub
End Class

End Namespace
