' Maps the Project entity onto the Projects table using NHibernate's mapping-by-code, with every
' column declared once in the constructor.
Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist

Namespace ixdeMex.Launcher.Services
Public Class ProjectMapping
    Inherits ClassMapping(Of Project)

    Public Sub New()
        MyBase.New()
        Me.Table("Projects")

        ' The database's identity column assigns the key, so a new Project gets its ID only after
        ' it is inserted.
        Me.Id(Of Long)(Function(x) x.ID, Sub(x) x.Generator(Generators.Identity))
        Me.Property(Of String)(Function(x) x.Name)
        Me.Property(Of Integer)(Function(x) x.Order)
        ' The folder link is stored as a FolderID foreign-key column instead of the default column
        ' name.
        Me.ManyToOne(Of ProjectFolder)(Function(x) x.Folder, Sub(x) x.Column("FolderID"))
        Me.Property(Of String)(Function(x) x.Host)
        Me.Property(Of String)(Function(x) x.Username)
        Me.Property(Of String)(Function(x) x.PasswordHash)
        Me.Property(Of Long)(Function(x) x.ProjectID)
        Me.Property(Of ProxyMode)(Function(x) x.ProxyMode)
        Me.Property(Of String)(Function(x) x.ProxyHost)
        Me.Property(Of String)(Function(x) x.ProxyUsername)
        Me.Property(Of String)(Function(x) x.ProxyPassword)
        Me.Property(Of String)(Function(x) x.ProxyProjectGUID)
    End Sub

End Class
End Namespace
