Public Class CustomParsing
	Private Structure AcceptedMatchLocation
		Public StartIndex As Integer
		Public EndIndex As Integer
	End Structure

	''' <summary>
	''' Function currently being used to separate a list of messages that start with the bytes in StartBytes and end with the byes in EndBytes 
	''' </summary>
	''' <remarks>
	''' It is not directly checking for invalid first found StartByte instances. Even though it checks that each start byte has a matching end byte
	''' and each end byte has an associated start byte, it is very possible that we will have chosen an invalid start byte simply because the next 
	''' instance of a correct End byte is after this invalid first start byte. We need to create a new method that can deal with multiple known start
	''' byte sequences. We should start at the most recent end byte and walk backwards until we hit the first start byte. However, if we have multiple
	''' start byte sequences possible, we should start with the longest and go down from there.</remarks>
	Public Shared Function FindByteSentencesInBuffer(ByVal Buffer As List(Of Byte), ByVal StartBytes() As Byte, ByVal EndBytes() As Byte, Optional ByVal TrailingBytesToRetrieve As Integer = 0) As BufferSearchReturnData
		' Example: start "$" (1 byte), end CR LF (2 bytes) and 1 trailing byte need at least 4
		' bytes.
		If Buffer.Count < StartBytes.Length + EndBytes.Length + TrailingBytesToRetrieve Then Return Nothing 'If we don't have enough bytes to form a complete phrase exit without doing anything

		Dim FoundStartByes As Boolean = False
		Dim FoundEndBytes As Boolean = False

		'If we have StartBytes then lets create a list of possible start locations. If we do not have StartBytes then we will wait until we have found a valid end location to back track to the start.
		If StartBytes.Length > 0 Then
			Dim CheckByte As Integer = 0
			' This pass only proves that a start exists. The full list of starts is built later.
			For CheckByte = 0 To Buffer.Count - 1
				If Buffer(CheckByte).Equals(StartBytes(0)) And Buffer.Count >= CheckByte + StartBytes.Length Then 'If our selected character is the beginning of a potential start string AND we have enough characters in our buffer to form a full start string beginning from this point then lets check the rest of the possible string
					Dim MatchFound As Boolean = True
					Dim CheckCharacter As Integer = 0
					For CheckCharacter = 0 To StartBytes.Length - 1
						If Buffer(CheckByte + CheckCharacter) <> StartBytes(CheckCharacter) Then MatchFound = False
					Next
					If MatchFound Then
						FoundStartByes = True
						Exit For
					End If
				End If
			Next
		Else
			FoundStartByes = True
		End If

		Dim CheckEndByte As Integer = 0
		' Scans backward for the last complete end marker whose final byte has at least
		' StartBytes.Length bytes before it.
		For CheckEndByte = Buffer.Count - 1 To 0 Step -1
			If Buffer(CheckEndByte).Equals(EndBytes(EndBytes.Length - 1)) AndAlso CheckEndByte >= StartBytes.Length AndAlso CheckEndByte >= EndBytes.Length - 1 Then 'If our selected character is the end of a potential end string AND we have enough characters before it to form a full start string in this point then lets check the rest of the possible string
				Dim MatchFound As Boolean = True
				Dim CheckCharacter As Integer = 0
				For CheckCharacter = 0 To EndBytes.Length - 1
					If Buffer(CheckEndByte - CheckCharacter) <> EndBytes(EndBytes.Length - 1 - CheckCharacter) Then MatchFound = False
				Next
				If MatchFound Then
					FoundEndBytes = True
					Exit For
				End If
			End If
		Next
		If FoundStartByes = False AndAlso FoundEndBytes Then Buffer.RemoveRange(0, CheckEndByte + 1)
		If FoundStartByes = False Or FoundEndBytes = False Then Return Nothing 'If we don't have at least one start and one end bytes then lets just exit

		'Now find all potential start locations (if we need to in our information buffer
		Dim PotentialStartLocations As New List(Of Integer)
		If StartBytes.Length > 0 Then
			'Check finding at least one start location
			Dim CheckByte As Integer = 0
			For CheckByte = 0 To Buffer.Count - 1
				If Buffer(CheckByte).Equals(StartBytes(0)) And Buffer.Count >= CheckByte + StartBytes.Length Then
					Dim SourceReference(StartBytes.Length - 1) As Byte
					Array.Copy(Buffer.ToArray, CheckByte, SourceReference, 0, StartBytes.Length)
					Dim ArrayMatches As Boolean = CompareReferenceArray(SourceReference, StartBytes)
					If ArrayMatches Then PotentialStartLocations.Add(CheckByte)
				End If
			Next
		Else
			' With no start marker a message begins at the buffer head, so at most one message is
			' found per call.
			PotentialStartLocations.Add(0)
		End If

		If PotentialStartLocations.Count = 0 Then Return Nothing 'If we don't have any start locations then lets just exit. We need the start and end locations to make a sentence.

		'Match precisely our potential start locations with end locations. Start at the beginning of the way from the head of the buffer until you find a start, then find the next fully accepted end location based on that.
		Dim AcceptedMatches As New List(Of AcceptedMatchLocation)
		' Each start pairs with the first end marker after it. A start inside an earlier match
		' replaces it, so the start nearest the end marker wins and no two matches share a marker.
		For Each CheckStart In PotentialStartLocations
			Dim CheckCharPosition As Integer = 0
			For CheckCharPosition = CheckStart + StartBytes.Length To Buffer.Count - 1
				' The end marker and its trailing bytes must fit. Example: a 2-byte end at
				' position 10 with 1 trailing byte needs Count >= 13.
				If Buffer(CheckCharPosition).Equals(EndBytes(0)) And Buffer.Count >= CheckCharPosition + (EndBytes.Length + TrailingBytesToRetrieve) Then
					Dim SourceReference(EndBytes.Length - 1) As Byte
					Array.Copy(Buffer.ToArray, CheckCharPosition, SourceReference, 0, EndBytes.Length)
					Dim ArrayMatches As Boolean = CompareReferenceArray(SourceReference, EndBytes)
					If ArrayMatches Then
						Dim MatchFound As New AcceptedMatchLocation
						MatchFound.StartIndex = CheckStart
						MatchFound.EndIndex = CheckCharPosition
						If AcceptedMatches.Count > 0 AndAlso CheckStart < AcceptedMatches(AcceptedMatches.Count - 1).EndIndex + EndBytes.Length + TrailingBytesToRetrieve Then
							If CheckStart < AcceptedMatches(AcceptedMatches.Count - 1).EndIndex Then
								AcceptedMatches(AcceptedMatches.Count - 1) = MatchFound
							End If
						Else
							AcceptedMatches.Add(MatchFound)
						End If
						Exit For 'If we have a match then lets break and move on to the next start char
					End If
				End If
			Next
		Next

		' Reached when every end marker lies before all starts or lacks its trailing bytes.
		If AcceptedMatches.Count = 0 Then Return Nothing

		Dim OutputBuffer As New BufferSearchReturnData
		'Create a list of the found strings by iterating all the starts and ends and extracting the strings we want
		For Each CurrentString In AcceptedMatches
			' Example: start 3, end 10, 2-byte end, 1 trailing byte gives 10 + 2 + 1 - 3 = 10
			' bytes, indices 3 to 12.
			Dim Length As Integer = CurrentString.EndIndex + EndBytes.Length + TrailingBytesToRetrieve - CurrentString.StartIndex
			Dim SourceReference(Length - 1) As Byte
			Array.Copy(Buffer.ToArray, CurrentString.StartIndex, SourceReference, 0, Length)
			OutputBuffer.FoundStrings.Add(SourceReference)
		Next
		'Create our unused buffer list by deleting from the head of the buffer until we reach our most recent end where we passed the last known complete instance of our 
		Dim TruncateIndex As Integer = AcceptedMatches(AcceptedMatches.Count - 1).EndIndex + (EndBytes.Length + TrailingBytesToRetrieve)
		Buffer.RemoveRange(0, TruncateIndex)
		OutputBuffer.RemainingBuffer = Buffer
		Return OutputBuffer
	End Function

	''' <summary>
	''' Function that tests for validating matching array contents in our ArrayComparer functions
	''' </summary>
	Private Shared Function CompareReferenceArray(Array1 As Byte(), Array2 As Byte()) As Boolean
		If Array1.Length <> Array2.Length Then Return False
		Dim CheckItem As Integer = 0
		For CheckItem = 0 To Array1.Length - 1
			If Array1(CheckItem) <> Array2(CheckItem) Then Return False
		Next
		Return True
	End Function

End Class
