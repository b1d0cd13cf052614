' Attribute that stores a section name, taken directly from a string or from ToString of another
' object.
Namespace Core
    Public Class SectionAttribute
        Inherits Attribute
        Property Name As String
        Public Sub New(ByVal name As Object)
            If TypeOf (name) Is String Then
                Me.Name = CType(name, String)
            Else
                Me.Name = name.ToString
            End If
        End Sub
    End Class
End Namespace
