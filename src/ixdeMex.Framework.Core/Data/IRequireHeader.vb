Imports System
Imports Microsoft.VisualBasic

Namespace Data

    ''' <summary>
    ''' represents a component requiring a header row
    ''' </summary>
    Public Interface IRequireHeader
        ''' <summary>
        ''' called when the first row is present
        ''' </summary>
        ''' <param name="row"></param>
        ''' <remarks>It can be used by the component to 
        ''' initialize header information</remarks>
        Sub ProcessHeader(ByRef row As TokenizedRow)
    End Interface

End Namespace
