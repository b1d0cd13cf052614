''' <summary>
''' Lets any IConnection send a string by encoding it as ASCII bytes.
''' </summary>
Public Module IConnectionExtensions
	<Runtime.CompilerServices.Extension>
	Public Sub Send(connection As IConnection, data As String)
		Dim buffer As Byte() = System.Text.Encoding.ASCII.GetBytes(data)
		connection.Send(buffer)
	End Sub
End Module
