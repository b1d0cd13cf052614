Namespace Comms
''' <summary>
''' Contains functions necessary for custom scanning of TCP data received from the socket connections.
''' </summary>
Public Class CustomParsing
    Private Structure AcceptedMatchLocation
        Public StartIndex As Integer
        Public EndIndex As Integer
    End Structure

    Public Shared Function FindByteSentencesInBuffer(ByVal Buffer As List(Of Byte), ByVal StartBytes() As Byte, ByVal EndBytes() As Byte, Optional ByVal TrailingBytesToRetrieve As Integer = 0) As BufferSearchReturnData
        ' This function looks for "sentences" that start with a specific byte sequence and end with a specific byte sequence.

        Dim sw As New Stopwatch
        sw.Start()

        If Buffer.Count < StartBytes.Length + EndBytes.Length + TrailingBytesToRetrieve Then
            Return Nothing
        End If

        Dim StartByteFound As Boolean = False
        Dim EndByteFound As Boolean = False
        Dim I As Integer = 0

        'Begin buffer has begin bytes test
        For I = 0 To Buffer.Count - 1
            If Buffer(I).Equals(StartBytes(0)) And Buffer.Count >= I + StartBytes.Length Then
                'We found the first start byte.
                'Test for full start byte (sequence)
                Dim MatchFound As Boolean = True
                For l As Integer = 0 To StartBytes.Length - 1
                    If Buffer(I + l) <> StartBytes(l) Then
                        MatchFound = False
                    End If
                Next

                If MatchFound Then
                    StartByteFound = True
                    Exit For
                End If

            End If
        Next


        'Begin buffer has end bytes test.
        Dim StartbyteLocations As List(Of Integer)
        Dim EndByteSearchIndex As Integer = 0
        For EndByteSearchIndex = Buffer.Count - 1 To 0 Step -1
            If Buffer(EndByteSearchIndex).Equals(EndBytes(EndBytes.Length - 1)) Then
                'We found the last end byte.
                'Test for full end byte (sequence)
                Dim MatchFound As Boolean = True
                For l As Integer = 0 To EndBytes.Length - 1
                    If EndByteSearchIndex - l < 0 OrElse Buffer(EndByteSearchIndex - l) <> EndBytes(EndBytes.Length - 1 - l) Then
                        MatchFound = False
                    End If
                Next

                If MatchFound Then
                    EndByteFound = True
                    Exit For
                End If

            End If
        Next

        If Not StartByteFound AndAlso EndByteFound Then Buffer.RemoveRange(0, EndByteSearchIndex + 1)
        If Not StartByteFound Or Not EndByteFound Then Return Nothing

        'Both end and beginning sentence bytes were located, now identify specific sentence matches

        'Start Byte Locations
        StartbyteLocations = New List(Of Integer)
        I = 0
        For I = 0 To Buffer.Count - 1
            If Buffer(I).Equals(StartBytes(0)) And Buffer.Count >= I + StartBytes.Length Then
                'Sure looks like they gave us a potential start byte and
                Dim potentialStartBytes(0 To StartBytes.Length - 1) As Byte
                Array.Copy(Buffer.ToArray, I, potentialStartBytes, 0, StartBytes.Length)

                If CompareReferenceArray(potentialStartBytes, StartBytes) Then
                    StartbyteLocations.Add(I)
                End If
            End If
        Next


        'Matching End Byte location
        ' First location of any end byte. From start + start byte to the sentence end. Identified for each start byte location
        If StartbyteLocations.Count = 0 Then
            Return Nothing
        End If

        Dim AcceptedLocations As New List(Of AcceptedMatchLocation)
        For Each startbyteLocation In StartbyteLocations
            I = 0
            For I = startbyteLocation + StartBytes.Length To Buffer.Count - 1
                If Buffer(I).Equals(EndBytes(0)) And Buffer.Count >= I + (EndBytes.Length + TrailingBytesToRetrieve) Then
                    Dim PotentialEndBytes(0 To EndBytes.Length - 1) As Byte
                    Array.Copy(Buffer.ToArray, I, PotentialEndBytes, 0, EndBytes.Length)

                    If CompareReferenceArray(PotentialEndBytes, EndBytes) Then
                        Dim newLocation As New AcceptedMatchLocation
                        newLocation.StartIndex = startbyteLocation
                        newLocation.EndIndex = I
                        If AcceptedLocations.Count > 0 AndAlso startbyteLocation < AcceptedLocations(AcceptedLocations.Count - 1).EndIndex + EndBytes.Length + TrailingBytesToRetrieve Then
                            If startbyteLocation < AcceptedLocations(AcceptedLocations.Count - 1).EndIndex Then
                                AcceptedLocations(AcceptedLocations.Count - 1) = newLocation
                            End If
                        Else
                            AcceptedLocations.Add(newLocation)
                        End If
                        Exit For
                    End If
                End If
            Next
        Next

        If AcceptedLocations.Count = 0 Then
            Return Nothing
        End If

        'Begin extracting the strings.
        Dim ReturnString As New BufferSearchReturnData
        For Each aLocation In AcceptedLocations
            Dim AcceptedSentenceLength As Integer
            AcceptedSentenceLength = aLocation.EndIndex + EndBytes.Length + TrailingBytesToRetrieve - aLocation.StartIndex
            Dim ExtractedSentence(0 To AcceptedSentenceLength - 1) As Byte
            Array.Copy(Buffer.ToArray, aLocation.StartIndex, ExtractedSentence, 0, AcceptedSentenceLength)
            ReturnString.FoundStrings.Add(ExtractedSentence)
        Next

        'Remove data.
        Dim BytesToRemove As Integer = AcceptedLocations(AcceptedLocations.Count - 1).EndIndex + (EndBytes.Length + TrailingBytesToRetrieve)
        Buffer.RemoveRange(0, BytesToRemove)

        ReturnString.RemainingBuffer = Buffer
        Return ReturnString


    End Function

    Private Shared Function CompareReferenceArray(ByVal Array1() As Byte, ByVal Array2() As Byte) As Boolean
        If Array1.Length <> Array2.Length Then
            Return False
        End If

        For I = 0 To Array1.Length - 1
            If Array1(I) <> Array2(I) Then
                Return False
            End If
        Next

        Return True

    End Function


End Class
End Namespace
