''' <summary>
''' Holds a listening port that round-trips through XML: Serialize writes it, and the string
''' constructor parses that XML and copies ListenPort back.
''' </summary>
Public Class TCPServerSettings
    Public Property ListenPort As Integer

    Public Function Serialize() As String
        Return XMLSerialization.GetXMLString(Me)
    End Function

    Public Sub New()
    End Sub

    Public Sub New(ByVal XMLSerializedObject As String)
        Dim Temp = XMLSerialization.LoadFromXMLString(Of TCPServerSettings)(XMLSerializedObject)
        Me.ListenPort = Temp.ListenPort
    End Sub
End Class
