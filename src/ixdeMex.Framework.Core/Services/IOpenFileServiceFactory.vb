Imports Microsoft.VisualBasic

Namespace Services

    ''' <summary>
    ''' represents an open file service factory
    ''' </summary>
    Public Interface IOpenFileServiceFactory

        Function Create() As IOpenFileService

        ''' <summary>
        ''' Takes back a service from Create; pair each Create with Release.
        ''' </summary>
        Sub Release(service As IOpenFileService)

    End Interface

End Namespace
