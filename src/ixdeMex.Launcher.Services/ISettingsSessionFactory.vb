' Opens NHibernate sessions on the settings database; SQLiteSettingsSessionFactory is one
' implementation.
Namespace ixdeMex.Launcher.Services

  Public Interface ISettingsSessionFactory

    Function Create() As NHibernate.ISession

  End Interface

End Namespace
