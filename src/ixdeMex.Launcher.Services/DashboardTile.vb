' Models a dashboard tile that can contain further tiles and saved searches, forming a tree, and
' maps it to the DashboardTiles table with NHibernate by code. A child points up through
' ParentTile. The parent exposes Tiles and SmartSearches collections, filled from rows whose
' ParentTileID equals its ID. Both collections are inverse, so the child's ParentTile reference is
' what persists the link. Code that adds a child must set both sides to keep the in-memory tree
' and the database in step. Saving or deleting a tile cascades to its children.
Imports ixdeMex.Launcher.Services
Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist
Imports NHibernate
Imports System.Linq
Imports System.Collections.Generic

Namespace ixdeMex.Launcher.Services
    Public Class DashboardTile

        Public Overridable Property ID() As Long
        Public Overridable Property Name() As String
        Public Overridable Property Order() As Integer

        Public Overridable Property Dashboard() As Dashboard
        Public Overridable Property ParentTile() As DashboardTile

        ''' <summary>
        ''' Both lists start empty so a new, unsaved tile can take children without a null check.
        ''' NHibernate replaces them with its own persistent collections when it loads a tile.
        ''' </summary>
        Public Overridable Property Tiles() As IList(Of DashboardTile) = New List(Of DashboardTile)
        Public Overridable Property SmartSearches() As IList(Of DashboardSmartSearch) = New List(Of DashboardSmartSearch)

    End Class

    Public Class DashboardTileMapping
        Inherits ClassMapping(Of DashboardTile)

        Public Sub New()
            Me.Table("DashboardTiles")

            Me.Id(Function(x As DashboardTile) x.ID, Sub(x)
                                                         x.Generator(Generators.Identity)
                                                     End Sub)
            Me.Property(Function(x As DashboardTile) x.Name)
            Me.Property(Function(x As DashboardTile) x.Order)
            Me.ManyToOne(Function(x As DashboardTile) x.Dashboard, Sub(x)
                                                                       x.Column("DashboardID")
                                                                   End Sub)
            Me.ManyToOne(Function(x As DashboardTile) x.ParentTile, Sub(x)
                                                                        x.Column("ParentTileID")
                                                                    End Sub)
            ' A bag keeps no order and no uniqueness, so the Order property does not sort the
            ' loaded list.
            Me.Bag(Function(x As DashboardTile) x.Tiles, Sub(x)
                                                             x.Key(Sub(key)
                                                                       key.Column("ParentTileID")
                                                                   End Sub)
                                                             ' Cascade.All carries save, update and delete from a
                                                             ' tile down to its subtiles. DeleteOrphans also
                                                             ' deletes a subtile's row once it is removed from
                                                             ' this list.
                                                             x.Cascade(Cascade.All Or Cascade.DeleteOrphans)
                                                             ' Because this side is inverse, it never writes
                                                             ' ParentTileID. For example, adding tile B to
                                                             ' A.Tiles without setting B.ParentTile = A cascades
                                                             ' a save of B with no parent.
                                                             x.Inverse(True)
                                                         End Sub, Sub(x)
                                                                      x.OneToMany()
                                                                  End Sub)
            Me.Bag(Function(x As DashboardTile) x.SmartSearches, Sub(x)
                                                                     x.Key(Sub(key)
                                                                               ' This uses the same column name as the Tiles key,
                                                                               ' but here it names the ParentTileID column of the
                                                                               ' DashboardSmartSearches table.
                                                                               key.Column("ParentTileID")
                                                                           End Sub)
                                                                     x.Cascade(Cascade.All Or Cascade.DeleteOrphans)
                                                                     x.Inverse(True)
                                                                 End Sub, Sub(x)
                                                                              x.OneToMany()
                                                                          End Sub)
        End Sub

    End Class
End Namespace
