Namespace MVVM

    ''' <summary>
    ''' Settable, so the owner can be given or swap its history navigator.
    ''' </summary>
    Public Interface IHasHistoryNavigation
        ''' <summary>
        ''' history navigation
        ''' </summary>
        ''' <returns></returns>
        Property History As MVVM.IHistoryNavigation

    End Interface

End Namespace
