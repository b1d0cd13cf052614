''' <summary>
''' Class used to store the string messages that are found in a buffer and all extra unusable bytes.
''' </summary>
Public Class BufferSearchReturnData
	''' <summary>
	''' Both lists start empty, so callers can iterate them without a null check.
	''' </summary>
	Public Sub New()
		FoundStrings = New List(Of Byte())
		RemainingBuffer = New List(Of Byte)
	End Sub

	Public Property FoundStrings As List(Of Byte())
	Public Property RemainingBuffer As List(Of Byte)
End Class
