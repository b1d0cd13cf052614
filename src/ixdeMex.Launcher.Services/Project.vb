Namespace ixdeMex.Launcher.Services
Public Class Project
    ''' <summary>
    ''' All properties are Overridable because NHibernate needs that to build lazy-loading proxies
    ''' of mapped classes.
    ''' </summary>
    Public Overridable Property ID As Long

    Public Overridable Property Name As String

    Public Overridable Property Order As Integer

    ''' <summary>
    ''' ProjectFolderMapping keys the folder's Projects by FolderID and marks that collection
    ''' inverse, so the folder side does not write this link.
    ''' </summary>
    Public Overridable Property Folder As ProjectFolder
    Public Overridable Property Host As String
    Public Overridable Property Username As String
    Public Overridable Property PasswordHash As String
    Public Overridable Property ProjectID As Long
    Public Overridable Property ProxyMode As ProxyMode
    Public Overridable Property ProxyHost As String
    Public Overridable Property ProxyUsername As String
    Public Overridable Property ProxyPassword As String
    Public Overridable Property ProxyProjectGUID As String
End Class
End Namespace
