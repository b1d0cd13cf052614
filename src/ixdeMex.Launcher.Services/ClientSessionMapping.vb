' Maps ClientSession to the ClientSessions table with NHibernate mapping-by-code. The constructor
' gives the ID an identity generator, so the database assigns it on insert. Each other property
' becomes a plain column named after the property by NHibernate's default convention. A property
' added to ClientSession is stored only once it is also registered here.
Imports NHibernate.Mapping.ByCode
Imports NHibernate.Mapping.ByCode.Conformist

Namespace ixdeMex.Launcher.Services
Public Class ClientSessionMapping
    Inherits ClassMapping(Of ClientSession)

    Public Sub New()
        Table("ClientSessions")

        Id(Function(x) x.ID, Sub(x) x.Generator(Generators.Identity))

        [Property](Function(x) x.Created)
        [Property](Function(x) x.Updated)
        [Property](Function(x) x.Version)

        [Property](Function(x) x.Username)
        [Property](Function(x) x.PasswordHash)
        [Property](Function(x) x.Host)

        [Property](Function(x) x.ProxyMode)
        [Property](Function(x) x.ProxyHost)
        [Property](Function(x) x.ProxyUsername)
        [Property](Function(x) x.ProxyPassword)
        [Property](Function(x) x.ProxyProjectGUID)

        [Property](Function(x) x.ProjectID)
        [Property](Function(x) x.WindowLeft)
        [Property](Function(x) x.WindowTop)
        [Property](Function(x) x.WindowWidth)
        [Property](Function(x) x.WindowHeight)
        [Property](Function(x) x.WindowState)
    End Sub

End Class
End Namespace
