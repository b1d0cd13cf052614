' Creates folder picker services, each of which the caller must dispose after use.
Imports Microsoft.VisualBasic

Namespace Services

    Public Interface IOpenFolderServiceFactory

        Function Create() As IOpenFolderService


    End Interface

End Namespace
