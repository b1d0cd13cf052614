Namespace Services

    ''' <summary>
    ''' asks the user for a file to save to (the counterpart of IOpenFileService)
    ''' </summary>
    Public Interface ISaveFileService

        Property FileName As String

        Property Filter As String

        Property InitialDirectory As String

        Function ShowDialog() As Boolean?

    End Interface

End Namespace
