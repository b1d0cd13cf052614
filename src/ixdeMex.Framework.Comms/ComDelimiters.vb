' Holds the byte markers that open and close a message, plus how many trailing bytes after the
' closing marker belong to that message.
Imports System.Text
Public Class ComDelimiters

	Public Sub New(NewStartBytes As Byte(), NewEndBytes As Byte(), NewExtraChars As Integer) 
			StartBytes = NewStartBytes
			EndBytes = NewEndBytes
			NumOfCharsAfterEndToRetrieve = NewExtraChars
	End Sub

	Public Sub New(NewStartString As String, NewEndString As String, NewExtraChars As Integer)
		' ASCII encoding turns any non-ASCII character into a '?' byte.
		StartBytes = Encoding.ASCII.GetBytes(NewStartString)
		EndBytes = Encoding.ASCII.GetBytes(NewEndString)
		NumOfCharsAfterEndToRetrieve = NewExtraChars
	End Sub

 Public Property StartBytes As Byte()

 Public Property EndBytes As Byte()

 Public Property NumOfCharsAfterEndToRetrieve As Integer

End Class
