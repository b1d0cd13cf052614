' Lets a field expose a settable title string for display.
Namespace MVVM

    Public Interface IFieldTitle

        Property Title() As String

    End Interface
End Namespace
