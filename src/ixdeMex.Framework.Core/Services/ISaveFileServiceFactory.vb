' Produces save file services through its single Create method.
Imports Microsoft.VisualBasic

Namespace Services

    Public Interface ISaveFileServiceFactory

        Function Create() As ISaveFileService


    End Interface

End Namespace
