Namespace MVVM

    ''' <summary>
    ''' marks an input field of a form
    ''' </summary>
    Public Interface IField
    End Interface

End Namespace
