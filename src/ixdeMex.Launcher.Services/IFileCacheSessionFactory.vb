' Supplies NHibernate sessions for the file cache, one per Create call.
Namespace ixdeMex.Launcher.Services

  Public Interface IFileCacheSessionFactory

    Function Create() As NHibernate.ISession

  End Interface

End Namespace
