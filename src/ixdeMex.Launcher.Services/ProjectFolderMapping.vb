Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist
Namespace ixdeMex.Launcher.Services
Public Class ProjectFolderMapping
    Inherits ClassMapping(Of ProjectFolder)
    Public Sub New()
        Table("ProjectFolders")
        ' The ID comes from a database identity column and is set when the row is inserted.
        Id(Of Long)(Function(p) p.ID, Sub(x) x.Generator(Generators.Identity))
        [Property](Of String)(Function(p) p.Name)
        [Property](Of Integer)(Function(p) p.Order)
        Bag(Function(p) p.Projects, Sub(c)
                                        c.Key(Sub(k) k.Column("FolderID"))
                                        ' Inverse means saving the folder does not update
                                        ' FolderID; the link is written from the project side, and
                                        ' a bag keeps no order.
                                        c.Inverse(True)
                                    End Sub, Sub(r) r.OneToMany())
    End Sub
End Class
End Namespace
