Namespace MVVM

    ''' <summary>
    ''' represents an item known by a numeric id and a display name
    ''' </summary>
    Public Interface INameID

        ReadOnly Property ID As Long

        ReadOnly Property Name As String

    End Interface

End Namespace
