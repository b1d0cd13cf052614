' Supplies the NHibernate sessions that VersionService uses to read and write ApplicationVersion
' rows.
Namespace ixdeMex.Launcher.Services

  Public Interface ILegacySettingsSessionFactory

    Function Create() As NHibernate.ISession

  End Interface

End Namespace
