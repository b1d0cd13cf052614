' Maps ApplicationVersion to the Version table. The database fills ID as an identity column, and
' every other property is stored in a column of the same name.
Imports Nh = NHibernate.Mapping

Namespace ixdeMex.Launcher.Services

  Public Class VersionMapping
    Inherits NHibernate.Mapping.ByCode.Conformist.ClassMapping(Of ApplicationVersion)

    Public Sub New()

      Table("Version")

      Id(Function(x) x.ID, Sub(x) x.Generator(NHibernate.Mapping.ByCode.Generators.Identity))
      [Property](Function(x) x.Version)
      [Property](Function(x) x.Downloaded)
      [Property](Function(x) x.LastExecution)
      [Property](Function(x) x.ExecutionAttempts)

    End Sub

  End Class

End Namespace
