' Immutable pairing of a Long ID with a name, exposed through INameID.
Namespace MVVM
Public Class NameID
    Implements INameID

    Public Sub New(id As Long, name As String)
        _ID = id
        _Name = name
    End Sub

    Public ReadOnly Property Name As String Implements INameID.Name
    Public ReadOnly Property ID As Long Implements INameID.ID
End Class
End Namespace
