Imports System.Runtime.CompilerServices
Imports System.IO

<AttributeUsage(AttributeTargets.Class)>
Public Class RequestAttribute
    Inherits System.Attribute

    ''' <summary>
    ''' The compiler fills filePath with the path of the source file that applies the attribute, and
    ''' Category takes that file's folder name, so .../Requests/Users/GetUser.vb gives Users.
    ''' </summary>
    Sub New(description As String, <CallerFilePath> Optional filePath As String = Nothing)

        Me.Description = description

        'make up is it's category based on the file name (category name)
        Me._Category = Path.GetFileName(Path.GetDirectoryName(filePath))

    End Sub

    Public Property Description As String
    ''' <summary>
    ''' Stays Read unless the attribute usage sets Operation as a named argument.
    ''' </summary>
    Public Property Operation As RequestOperationType = RequestOperationType.Read

    Private _Category As String
    Public ReadOnly Property Category As String
        Get
            Return _Category
        End Get
    End Property

End Class

<AttributeUsage(AttributeTargets.Property)>
Public Class RequestParameterAttribute
    Inherits Attribute

    ''' <summary>
    ''' order receives the line number where the attribute is written, so properties sort in
    ''' declaration order unless an explicit order is passed.
    ''' </summary>
    Sub New(description As String, <CallerLineNumber> Optional order As Integer = Nothing)

        Me.Description = description
        Me.Order = order

    End Sub

    Public Property Description As String
    Public Property Order As Integer
    Public Property IsRequired As Boolean = True
    Public Property ParameterType As DocumentationParameterType = DocumentationParameterType.Default

End Class

Public Class ResponseAttribute
    Inherits Attribute

    Sub New()
    End Sub

End Class
