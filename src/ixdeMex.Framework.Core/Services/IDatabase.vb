Imports Microsoft.VisualBasic

Namespace Services

    ''' <summary>
    ''' represents a database
    ''' </summary>
    Public Interface IDatabase

        ''' <summary>
        ''' Each call gives a new ISession, which is IDisposable; dispose it after use.
        ''' </summary>
        Function CreateSession() As ISession

    End Interface

End Namespace
