Namespace CommsV2
Public Class ComDelimiters
    Public Property StartBytes As Byte()
    Public Property EndBytes As Byte()
    ''' <summary>
    ''' While parsing for the EndByte array, this number of chars will be retrieved after the end of the sentence and before the start of the next sentence. If they can't be retrieved due to no additional bytes in the buffer, the sentence assumes to be incomplete
    ''' </summary>
    ''' <value>Represents the number of chars to retrieve</value>
    ''' <returns>Returns the number of chars to retrieve</returns>
    ''' <remarks>Everytime a new sentence is ready to be detected within the buffer, the number of chars specified will continue to retrieve themselves into the buffer until an appropriate amount of characters exist in the buffer to support this. If the number of trailing bytes is to high the sentence assumes to be incomplete regardless of if the end indicator was in buffer. If this value is set to 0, no additional characters will be retrieved</remarks>
    Public Property NumOfCharsAfterEndToRetrieve As Integer

    Public Sub New(ByVal NewStartBytes As Byte(), ByVal NewEndBytes As Byte(), ByVal NewExtraChars As Integer)
        Me.StartBytes = NewStartBytes
        Me.EndBytes = NewEndBytes
        Me.NumOfCharsAfterEndToRetrieve = NewExtraChars
    End Sub

    Public Sub New(ByVal NewStartString As String, ByVal NewEndString As String, ByVal NewExtraChars As Integer)
        Me.StartBytes = System.Text.ASCIIEncoding.ASCII.GetBytes(NewStartString)
        Me.EndBytes = System.Text.ASCIIEncoding.ASCII.GetBytes(NewEndString)
        Me.NumOfCharsAfterEndToRetrieve = NewExtraChars
    End Sub

End Class
End Namespace
