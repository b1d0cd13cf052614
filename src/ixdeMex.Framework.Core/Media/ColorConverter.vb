' Turns hex colour text into ArgbColor values and builds evenly spaced gradient stops between two
' colours. ParseHexColor expands short forms to eight hex digits before it splits them into bytes.
' GradientColors calls ColorFromGradientPosition once per step, and each call interpolates the
' colour channels and sets the offset to position divided by size.
Namespace Media
Public NotInheritable Class ColorConverter
  Private Shared ReadOnly cLf As Integer = AscW(ControlChars.Lf)
  Private Shared ReadOnly c0 As Integer = AscW("0"c)
  Private Shared ReadOnly cALower As Integer = AscW("a"c)
  Private Shared ReadOnly cAUpper As Integer = AscW("A"c)

  Public Shared Function ParseHexColor(colorString As String) As ArgbColor
    If String.IsNullOrEmpty(colorString) Then
      Throw New ArgumentNullException("cannot be null or empty", "colorString")
    End If
    ' Every "#" and every space is removed wherever it appears, so "# ff 00 aa" becomes "ff00aa".
    ' The digits are then read as alpha, red, green and blue.
    Dim [cStr] As String = colorString.Replace("#", "").Replace(" ", "")
    If [cStr].Length <> 8 Then
      If [cStr].Length = 6 Then
        [cStr] = String.Format("FF{0}", [cStr])
      ElseIf [cStr].Length = 4 Then
        ' Four digits become one byte each, with each digit doubled: "ABCD" gives "AABBCCDD".
        [cStr] = String.Format("{0}{0}{1}{1}{2}{2}{3}{3}", [cStr].Substring(0, 1), [cStr].Substring(1, 1), [cStr].Substring(2, 1), [cStr].Substring(3, 1))
      ElseIf [cStr].Length = 3 Then
        Dim r As String = [cStr].Substring(0, 1)
        Dim g As String = [cStr].Substring(1, 1)
        Dim b As String = [cStr].Substring(2, 1)
        ' Three digits become "FF" followed by each digit doubled, so "f0a" gives "FFff00aa". Any
        ' length other than 3, 4, 6 or 8 throws.
        [cStr] = String.Format("FF{0}{1}{2}{3}{4}{5}", r, r, g, g, b, b)
      Else
        Throw New Exception("Color format not accepted.")
      End If
    End If
    ' Convert.ToByte with base 16 accepts both upper and lower case, and it throws FormatException
    ' on any other character.
    Dim a As Byte = System.Convert.ToByte([cStr].Substring(0, 2), 16)
    Dim r1 As Byte = System.Convert.ToByte([cStr].Substring(2, 2), 16)
    Dim g1 As Byte = System.Convert.ToByte([cStr].Substring(4, 2), 16)
    Dim b1 As Byte = System.Convert.ToByte([cStr].Substring(6, 2), 16)
    Return New ArgbColor(a, r1, g1, b1)
  End Function

  ''' <summary>
  ''' Maps one hex digit to a value from 0 to 15 by adding cLf, the line feed code 10, so "C" gives
  ''' 67 - 65 + 10 = 12.
  ''' </summary>
  Private Shared Function ParseHexChar(c As Char) As Integer
    Dim chr As Integer = AscW(c)

    If ((c >= "0"c) AndAlso (c <= "9"c)) Then
      Return (chr - c0)
    End If

    If ((c >= "a"c) AndAlso (c <= "f"c)) Then
      Return (chr - cALower + cLf)
    End If

    If ((c >= "A"c) AndAlso (c <= "F"c)) Then
      Return (chr - cAUpper + cLf)
    End If

    Throw New FormatException("Illegal hex char token")
  End Function

  ''' <summary>
  ''' Interpolates red, green and blue linearly and never reads either alpha. For example, red 0 to
  ''' 255 at position 1 of size 4 gives 255 * 1 / 4 = 63.75, which CInt rounds to 64, and the offset
  ''' is 0.25. While position stays between 0 and size, each channel stays between its start and end
  ''' values.
  ''' </summary>
  Public Shared Function ColorFromGradientPosition(startColor As ArgbColor, endColor As ArgbColor, position As Integer, size As Integer) As GradientStop
    Dim rS As Integer = startColor.R
    Dim rE As Integer = endColor.R
    Dim gS As Integer = startColor.G
    Dim gE As Integer = endColor.G
    Dim bS As Integer = startColor.B
    Dim bE As Integer = endColor.B

    Dim r As Integer = Math.Abs(rS + CInt(CDbl((rE - rS) * position) / size))
    Dim g As Integer = Math.Abs(gS + CInt(CDbl((gE - gS) * position) / size))
    Dim b As Integer = Math.Abs(bS + CInt(CDbl((bE - bS) * position) / size))

    Return New GradientStop(CByte(r), CByte(g), CByte(b), CDbl(position) / size)
  End Function

  ''' <summary>
  ''' Produces offsets 0, 0.25, 0.5 and 0.75 for four colours, so the last stop is one step short of
  ''' endColor. A count of zero or less gives an empty list.
  ''' </summary>
  Public Shared Function GradientColors(startColor As ArgbColor, endColor As ArgbColor, numberOfColors As Integer) As List(Of GradientStop)
    Dim output = New List(Of GradientStop)()
    For i As Integer = 0 To numberOfColors - 1
      Dim c = ColorFromGradientPosition(startColor, endColor, i, numberOfColors)
      output.Add(c)
    Next
    Return output
  End Function
End Class
End Namespace
