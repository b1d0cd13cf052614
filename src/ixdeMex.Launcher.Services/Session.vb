' Holds one persisted launcher session, with the chosen server, login details, project and main
' window placement, together with its NHibernate by-code mapping to the Session table.
Namespace ixdeMex.Launcher.Services
Public Class Session
    ''' <summary>
    ''' The properties are Overridable so NHibernate can create proxies of this class.
    ''' </summary>
    Public Overridable Property ID As Long
    Public Overridable Property Created As Date
    Public Overridable Property Updated As Date
    Public Overridable Property ServerID As Long
    Public Overridable Property Version As String
    Public Overridable Property Username As String
    Public Overridable Property PasswordHash As String
    Public Overridable Property ProjectID As Integer
    Public Overridable Property WindowLeft As Double
    Public Overridable Property WindowTop As Double
    Public Overridable Property WindowWidth As Double
    Public Overridable Property WindowHeight As Double
    Public Overridable Property WindowState As WindowState
End Class

Public Class SessionMapping
    Inherits NHibernate.Mapping.ByCode.Conformist.ClassMapping(Of Session)

    Public Sub New()
        MyBase.Table("Session")
        ' The database assigns the ID on insert, so a new Session keeps ID 0 until it is saved.
        MyBase.Id(Function(x) x.ID, Sub(x) x.Generator(NHibernate.Mapping.ByCode.Generators.Identity))
        MyBase.Property(Function(x) x.Created)
        MyBase.Property(Function(x) x.Updated)
        MyBase.Property(Function(x) x.ServerID)
        MyBase.Property(Function(x) x.Version)
        MyBase.Property(Function(x) x.Username)
        MyBase.Property(Function(x) x.PasswordHash)
        MyBase.Property(Function(x) x.ProjectID)
        MyBase.Property(Function(x) x.WindowLeft)
        MyBase.Property(Function(x) x.WindowTop)
        MyBase.Property(Function(x) x.WindowWidth)
        MyBase.Property(Function(x) x.WindowHeight)
        ' Each property maps to a column of the same name; WindowState uses NHibernate's default
        ' enum mapping.
        MyBase.Property(Function(x) x.WindowState)
    End Sub
End Class
End Namespace
