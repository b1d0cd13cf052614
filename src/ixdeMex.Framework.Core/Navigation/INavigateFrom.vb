Imports Microsoft.VisualBasic

Namespace Navigation

    ''' <summary>
    ''' represents a page navigation event handler
    ''' </summary>
    Public Interface INavigateFrom
        ''' <summary>
        ''' called when navigation occurs from the current page
        ''' </summary>
        Sub OnNavigatedFrom()
    End Interface

End Namespace
