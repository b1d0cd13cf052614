' A row of the Version table, mapped by VersionMapping. VersionService creates one with Version
' and Downloaded set when it adds a download, and its Overridable members let NHibernate build
' proxies.
Namespace ixdeMex.Launcher.Services

  Public Class ApplicationVersion

    Public Overridable Property ID As Long

    Public Overridable Property Version As String

    Public Overridable Property Downloaded As Date

    Public Overridable Property LastExecution As Date

    Public Overridable Property ExecutionAttempts As Integer

  End Class

End Namespace
