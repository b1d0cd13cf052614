' Holds one stored launcher session: login, host, proxy, project and window settings, with
' creation and update times, keyed by a numeric ID. Every property is Overridable, which
' NHibernate needs to build lazy-loading proxies. ClientSessionMapping maps each property to the
' ClientSessions table.
Namespace ixdeMex.Launcher.Services
Public Class ClientSession
    Public Overridable Property ID() As Long

    Public Overridable Property Created() As Date

    Public Overridable Property Updated() As Date

    Public Overridable Property Version() As String

    Public Overridable Property Username() As String

    Public Overridable Property PasswordHash() As String

    Public Overridable Property Host() As String

    Public Overridable Property ProxyMode() As ProxyMode

    Public Overridable Property ProxyHost() As String

    Public Overridable Property ProxyUsername() As String

    Public Overridable Property ProxyPassword() As String

    Public Overridable Property ProxyProjectGUID() As String

    Public Overridable Property ProjectID() As Integer

    Public Overridable Property WindowLeft() As Double

    Public Overridable Property WindowTop() As Double

    Public Overridable Property WindowWidth() As Double

    Public Overridable Property WindowHeight() As Double

    Public Overridable Property WindowState() As WindowState

End Class
End Namespace
