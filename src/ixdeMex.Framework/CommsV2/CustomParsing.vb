Namespace CommsV2
Public Class CustomParsing

    ''' <summary>
    ''' Finds any byte sentences defined by the start and end delimiters within a byte list (Buffer).
    ''' </summary>
    ''' <param name="Buffer">List of Bytes representing the buffer to be searched for the start and end bytes.</param>
    ''' <param name="StartBytes">Start of the sentence.</param>
    ''' <param name="EndBytes">End of the sentence.</param>
    ''' <param name="TrailingBytesToRetrieve">Used to detect if a complete sentence is available. Buffer must contain this number of bytes after the EndBytes sequence. This parameter is customizable by the user of the attached parameter class. The value of zero is explicit in some use cases of the Com Parameter classes. If this is set to zero and the parameters specify an ending indicator of a CR and LF, and the possibility of multiple CR's exist within a string returned as acceptable, then the BufferFound will have it's CR flag truncated after the last CR. This situation should be handled. Otherwise, there is a chance that the buffer search will repeatedly return as found (valid) even though it never consumes those surplus CR bytes.</param>
    ''' <returns>A BufferFound class containing all isolated byte arrays found and a count of the number of bytes from the beginning of the buffer to the end of the last sentence found.</returns>
    ''' <remarks></remarks>
    Public Shared Function FindByteSentencesInBuffer(ByVal Buffer As List(Of Byte), ByVal StartBytes As Byte(), ByVal EndBytes As Byte(), Optional ByVal TrailingBytesToRetrieve As Integer = 0) As BufferSearchReturnData
        'The Buffer should allow for eventually backed up data to start overwriting itself properly so as to
        'not exhaust available memory space.

        'If buffer doesn't contain sufficient data to support trailing chars leave
        If Buffer.Count < StartBytes.Length + EndBytes.Length + TrailingBytesToRetrieve Then
            Return Nothing
        End If

        'Quick check to see if full set of start and end indicators exist in the buffer. If not, leave and don't
        'waste processing
        Dim StartIsPresent As Boolean = False
        Dim EndIsPresent As Boolean = False
        If StartBytes.Length > 0 Then

            For Index As Integer = 0 To Buffer.Count - 1
                If Buffer(Index).Equals(StartBytes(0)) And Buffer.Count >= Index + StartBytes.Length Then
                    Dim StartBytesCount As Boolean = True

                    For Counter As Integer = 0 To StartBytes.Length - 1
                        If Buffer.Item(Index + Counter) <> StartBytes(Counter) Then
                            StartBytesCount = False
                        End If
                    Next

                    If StartBytesCount = True Then
                        StartIsPresent = True
                        Exit For
                    End If

                End If
            Next
        Else
            'No start bytes to be searched for
            StartIsPresent = True
        End If

        Dim LastEndIndex As Integer = -1
        For Index = Buffer.Count - 1 To 0 Step -1

            'The start-present condition is not needed here, the start bytes are checked before the end bytes anyway.
            If Buffer.Item(Index) = EndBytes(EndBytes.Length - 1) AndAlso Index >= StartBytes.Length AndAlso Index >= EndBytes.Length - 1 Then
                Dim EndBytesCount As Boolean = True

                For Counter As Integer = 0 To EndBytes.Length - 1
                    If Buffer.Item(Index - Counter) <> EndBytes(EndBytes.Length - 1 - Counter) Then
                        EndBytesCount = False
                    End If
                Next

                If EndBytesCount = True Then
                    EndIsPresent = True
                    LastEndIndex = Index
                    Exit For
                End If
            End If
        Next

        If StartIsPresent = False AndAlso EndIsPresent Then Buffer.RemoveRange(0, LastEndIndex + 1)
        If StartIsPresent = False Or EndIsPresent = False Then
            Return Nothing
        End If


        'End quick check

        'Start search for start sequence sentence
        'NOTE: Due to Comms specifics, lookup order was altered in the following search. Originally it was Start, End, End0, End1... Now switched to Start, End, End0, End

        Dim StartLocation As List(Of Integer) = New List(Of Integer)
        If StartBytes.Length > 0 Then

            For Index As Integer = 0 To Buffer.Count - 1
                If Buffer(Index).Equals(StartBytes(0)) And Buffer.Count >= Index + StartBytes.Length Then
                    Dim StartArray() As Byte = New Byte(0 To StartBytes.Length - 1) {}
                    Array.Copy(Buffer.ToArray, Index, StartArray, 0, StartBytes.Length)
                    If CompareReferenceArray(StartArray, StartBytes) = True Then
                        StartLocation.Add(Index)
                    End If
                End If

            Next
        Else
            StartLocation.Add(0)

        End If

        'If the start sequence is never found, leave
        If StartLocation.Count = 0 Then
            Return Nothing
        End If

        'If the sentence never completes, leave
        'Start looking for the end indicating sentence
        Dim AcceptedMatches As List(Of AcceptedMatchLocation) = New List(Of AcceptedMatchLocation)
        For Each StartIndex As Integer In StartLocation
            If AcceptedMatches.Count > 0 AndAlso StartIndex < AcceptedMatches(AcceptedMatches.Count - 1).EndIndex + EndBytes.Length + TrailingBytesToRetrieve Then
                Continue For
            End If

            For Index As Integer = StartIndex + StartBytes.Length To Buffer.Count - 1
                If Buffer.Item(Index).Equals(EndBytes(0)) And Buffer.Count >= Index + (EndBytes.Length + TrailingBytesToRetrieve) Then
                    Dim EndArray() As Byte = New Byte(0 To EndBytes.Length - 1) {}
                    Array.Copy(Buffer.ToArray, Index, EndArray, 0, EndBytes.Length)
                    If CompareReferenceArray(EndArray, EndBytes) = True Then
                        'At this point we definitely know we found a match. Other than parse fields, there is no need of anything else from outside. 
                        Dim NewMatch As AcceptedMatchLocation = New AcceptedMatchLocation
                        NewMatch.StartIndex = StartIndex
                        NewMatch.EndIndex = Index
                        AcceptedMatches.Add(NewMatch)
                        Exit For
                    End If
                End If

            Next
        Next

        If AcceptedMatches.Count = 0 Then
            Return Nothing
        End If

        'If the end-sequence is never found, leave. Otherwise, populate the BufferFound Data structure
        Dim Retval As BufferSearchReturnData = New BufferSearchReturnData
        For Each Match As AcceptedMatchLocation In AcceptedMatches
            Dim BufferSize As Integer = Match.EndIndex + EndBytes.Length + TrailingBytesToRetrieve - Match.StartIndex
            Dim Buf() As Byte = New Byte(0 To BufferSize - 1) {}
            Array.Copy(Buffer.ToArray, Match.StartIndex, Buf, 0, BufferSize)
            Retval.FoundStrings.Add(Buf)
        Next

        'Remove the found start and end indices from the buffer. This will implicitly remove any extra characters that were retrieved
        Dim RemoveCount As Integer = AcceptedMatches(AcceptedMatches.Count - 1).EndIndex + (EndBytes.Length + TrailingBytesToRetrieve)
        Buffer.RemoveRange(0, RemoveCount)

        'Load the remaining buffer into the BufferFound structure
        Retval.RemainingBuffer = Buffer

        'Return it
        Return Retval

    End Function

    Private Shared Function CompareReferenceArray(ByVal Array1 As Byte(), ByVal Array2 As Byte()) As Boolean
        If Array1.Length <> Array2.Length Then
            Return False
        End If

        For Index As Integer = 0 To Array1.Length - 1
            If Array1(Index) <> Array2(Index) Then
                Return False
            End If
        Next

        Return True
    End Function

    Private Structure AcceptedMatchLocation
        Dim StartIndex As Integer
        Dim EndIndex As Integer
    End Structure

End Class
End Namespace
