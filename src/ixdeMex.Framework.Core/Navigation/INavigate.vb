Namespace Navigation

    ''' <summary>
    ''' represents an object that asks for navigation
    ''' </summary>
    Public Interface INavigate

        ''' <summary>
        ''' fired for each navigation the object asks for
        ''' </summary>
        ReadOnly Property WhenNavigateRequested As IObservable(Of NavigationRequest)

    End Interface

    ''' <summary>
    ''' represents an object that owns a navigation manager, through which its own requests and
    ''' those forwarded to it are published
    ''' </summary>
    Public Interface INavigationManager
        Inherits INavigate

        ReadOnly Property Navigation As NavigationManager

    End Interface

End Namespace
