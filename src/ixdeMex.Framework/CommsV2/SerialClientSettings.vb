' Carries a serial client's COM port name and baud rate to and from an XML string.
' SerialClient.SerializedSettings fills one from its own values, and the string constructor
' rebuilds one by loading a temporary copy and taking its two values.
Imports ixdeMex.Framework.Core.Serialization


Namespace CommsV2
Public Class SerialClientSettings

    Public Property ComPort As String
        Get
            Return _ComPort
        End Get
        Set(value As String)
            _ComPort = value
        End Set
    End Property
    Private _ComPort As String

    Public Property BaudRate As Integer
        Get
            Return _BaudRate
        End Get
        Set(value As Integer)
            _BaudRate = value
        End Set
    End Property
    Private _BaudRate As Integer

    Public Function Serialize() As String
        Return XMLSerialization.GetXMLString(Of SerialClientSettings)(Me)
    End Function

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Only these two values round-trip; SerialClient's parity, data bits and stop bits are not
    ''' stored here.
    ''' </summary>
    Public Sub New(XMLSerializedObject As String)
        Dim tmpSer As SerialClientSettings = XMLSerialization.LoadFromXMLString(Of SerialClientSettings)(XMLSerializedObject)

        Me.ComPort = tmpSer.ComPort
        Me.BaudRate = tmpSer.BaudRate

    End Sub

End Class
End Namespace
