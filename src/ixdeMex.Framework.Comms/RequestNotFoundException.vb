''' <summary>
''' Exception carrying the name of a request that was not found. The string constructor implicitly
''' calls the base parameterless constructor, so Message keeps the default text and the name is
''' available only through RequestName. The parameterless constructor leaves RequestName as Nothing.
''' </summary>
Public Class RequestNotFoundException
    Inherits Exception


    ' *************************************************************************************************************************************************
    ' ** CONSTRUCTORS
    ' *************************************************************************************************************************************************
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(requestName As String)
        Me.RequestName = requestName
    End Sub


    ' *************************************************************************************************************************************************
    ' ** PROPERTIES
    ' *************************************************************************************************************************************************

    Public Property RequestName As String
End Class
