Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist
Namespace ixdeMex.Launcher.Services
Public Class ProjectFolderMapping
    Inherits ClassMapping(Of ProjectFolder)
    Public Sub New()
        Table("ProjectFolders")
        Id(Of Long)(Function(p) p.ID, Sub(x) x.Generator(Generators.Identity))
        [Property](Of String)(Function(p) p.Name)
        [Property](Of Integer)(Function(p) p.Order)
    End Sub
End Class
End Namespace
