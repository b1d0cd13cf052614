' Defines a saved search placed on a dashboard and its NHibernate by-code mapping to the
' DashboardSmartSearches table. The entity holds plain values plus references to its dashboard, a
' parent tile and a project. The mapping class stores each reference as a foreign key column, and
' NHibernate resolves that column back to the related entity when loading. The parent tile
' reference is the side that persists membership in a tile's SmartSearches collection.
Imports ixdeMex.Launcher.Services
Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist
Imports NHibernate
Imports System.Linq

Namespace ixdeMex.Launcher.Services
    ''' <summary>
    ''' Members are Overridable so NHibernate can build proxy subclasses that intercept property
    ''' access for lazy loading.
    ''' </summary>
    Public Class DashboardSmartSearch

        Public Overridable Property ID() As Long
        Public Overridable Property Name() As String
        ''' <summary>
        ''' Hexadecimal Color value (AARRGGBB)
        ''' </summary>
        Public Overridable Property Color() As String
        Public Overridable Property Order() As Integer

        Public Overridable Property Dashboard() As Dashboard
        ''' <summary>
        ''' Points back to the tile whose SmartSearches bag holds this row. Because that bag is
        ''' inverse, setting this property, not adding to the bag, is what writes ParentTileID.
        ''' </summary>
        Public Overridable Property ParentTile() As DashboardTile

        ''' <summary>
        ''' Project of ClientSmartSearch
        ''' </summary>
        Public Overridable Property Project As Project
        ''' <summary>
        ''' Kept as a plain number rather than an association, so NHibernate loads no related entity
        ''' for it.
        ''' </summary>
        Public Overridable Property ClientSmartSearchID As Long

    End Class

    Public Class DashboardSmartSearchMapping
        Inherits ClassMapping(Of DashboardSmartSearch)

        Public Sub New()
            Me.Table("DashboardSmartSearches")

            ' The identity generator leaves key creation to the database, so ID stays at its
            ' default 0 until the object is inserted.
            Me.Id(Function(x As DashboardSmartSearch) x.ID, Sub(x)
                                                                x.Generator(Generators.Identity)
                                                            End Sub)
            ' No column names are given here, so each column takes its property's name; for
            ' example, Order maps to a column called Order.
            Me.Property(Function(x As DashboardSmartSearch) x.Name)
            Me.Property(Function(x As DashboardSmartSearch) x.Color)
            Me.Property(Function(x As DashboardSmartSearch) x.Order)
            ' Each ManyToOne stores only the related row's key in the named column and loads the
            ' related object from that key.
            Me.ManyToOne(Function(x As DashboardSmartSearch) x.Dashboard, Sub(x)
                                                                              x.Column("DashboardID")
                                                                          End Sub)
            Me.ManyToOne(Function(x As DashboardSmartSearch) x.ParentTile, Sub(x)
                                                                               x.Column("ParentTileID")
                                                                           End Sub)
            Me.ManyToOne(Function(x As DashboardSmartSearch) x.Project, Sub(x)
                                                                            x.Column("ProjectID")
                                                                        End Sub)
            Me.Property(Function(x As DashboardSmartSearch) x.ClientSmartSearchID)
        End Sub

    End Class
End Namespace
