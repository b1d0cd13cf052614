Imports System.Runtime.CompilerServices

Public Module BitArrays

    ''' <summary>
    ''' Returns an array of bytes that is generated from the bit array
    ''' </summary>
    ''' <param name="inputIndex">BitArray</param>
    ''' <returns>byte array</returns>
    <Extension>
    Public Function ToBytes(inputIndex As BitArray) As Byte()
        ' Packs bits least significant first, so bit i becomes bit i mod 8 of byte i \ 8. The bits
        ' 1,0,0,0,0,0,0,0 give 0x01.
        Dim counter As Integer = 0
        Dim counter2 As Byte = 0
        Dim byteValues As New List(Of Byte)

        For i As Integer = 0 To inputIndex.Count - 1
            counter += 1
            ' Each new bit enters at bit 7 and earlier bits shift down, so after eight bits the
            ' first one sits at bit 0.
            counter2 = counter2 >> 1

            'Add a specific bit value to the current element of the byteValue list
            counter2 = counter2 + If(inputIndex(i), 128, 0)

            'Now we check if this is a fully completed byte value (8 bits)
            If counter >= 8 Then
                byteValues.Add(counter2)
                counter2 = 0

                'This is just in the event that the bit array is only 1 byte long
                If i <> inputIndex.Count - 1 Then
                    ' Leaving counter at 8 after the last bit stops the padding step from
                    ' appending an extra byte when the length is a multiple of 8.
                    counter = 0
                End If
            End If
        Next

        'Incase the bit array does not end on a full byte, we fill in the rest of the byte by shifting to the right
        'The remaining bits have to be 0

        If counter < 8 Then
            ' Shifting the partial byte down moves its first bit to bit 0. The bits 1,1,0 build
            ' 96, and five shifts make it 3. An empty array yields one zero byte.
            While counter < 8
                counter += 1

                counter2 = counter2 >> 1
            End While

            byteValues.Add(counter2)
        End If

        Return byteValues.ToArray
    End Function
End Module
