Imports System
Imports Microsoft.VisualBasic

Namespace Data

    ''' <summary>
    ''' represents an identifier of a given object
    ''' </summary>
    Public Interface IIdentifier

        ''' <summary>
        ''' uniquely identifies the object
        ''' </summary>
        Property ID As Long

    End Interface

End Namespace
