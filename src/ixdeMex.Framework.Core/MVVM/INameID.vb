Namespace MVVM

    ''' <summary>
    ''' represents an item known by a numeric id and a display name
    ''' </summary>
    Public Interface INameID
        Inherits IName

        ReadOnly Property ID As Long

    End Interface

End Namespace
