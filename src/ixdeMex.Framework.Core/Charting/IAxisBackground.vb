Namespace Charting

    ''' <summary>
    ''' represents a background element
    ''' </summary>
    Public Interface IAxisBackground
        ''' <summary>
        ''' the title of the background
        ''' </summary>
        ''' <returns></returns>
        ReadOnly Property Title As String
    End Interface

End Namespace
