' Stores a color as alpha, red, green and blue bytes and converts it from hex strings, normalized
' floats and interpolation, and back to "#AARRGGBB" text. Equality compares all four channels, and
' Equals, the operators and GetHashCode all use those same bytes. GetLeastUsedColor orders palette
' colors by how often each appears in a usage list and returns the least used one.
Imports ixdeMex.Framework.Core.Utilities

Namespace Media
Public Structure ArgbColor

#Region "Member Fields"

    Private _A As Byte, _R As Byte, _G As Byte, _B As Byte
    Private Shared _White As ArgbColor = New ArgbColor(255, 255, 255, 255)
    Private Shared _Black As ArgbColor = New ArgbColor(255, 0, 0, 0)

#End Region

#Region "Properties"

    Public Shared ReadOnly Property White As ArgbColor
        Get
            Return _White
        End Get
    End Property

    Public Shared ReadOnly Property Black As ArgbColor
        Get
            Return _Black
        End Get
    End Property

#End Region

#Region "Constructors"

    Public Sub New(hex As String)
        ' A null or empty string gives opaque white instead of failing; any other string is parsed
        ' by ColorConverter.ParseHexColor and copied channel by channel.
        If (String.IsNullOrEmpty(hex)) Then
            _A = 255
            _R = 255
            _G = 255
            _B = 255
        Else
            Dim result As ArgbColor = ColorConverter.ParseHexColor(hex)
            _A = result.A
            _R = result.R
            _G = result.G
            _B = result.B
        End If
    End Sub

    Public Sub New(r As Byte, g As Byte, b As Byte)
        ' Alpha defaults to 255, so colors built from three channels are fully opaque.
        Me.New(255, r, g, b)
    End Sub

    Public Sub New(a As Byte, r As Byte, g As Byte, b As Byte)
        _A = a
        _R = r
        _G = g
        _B = b
    End Sub

#End Region

#Region "Additional Properties"

    Public ReadOnly Property A As Byte
        Get
            Return _A
        End Get
    End Property

    Public ReadOnly Property R As Byte
        Get
            Return _R
        End Get
    End Property

    Public ReadOnly Property G As Byte
        Get
            Return _G
        End Get
    End Property

    Public ReadOnly Property B As Byte
        Get
            Return _B
        End Get
    End Property

    Public ReadOnly Property fA() As Single
        Get
            ' The normalized channels range from 0 to 1; for example, 128 / 255 gives about 0.502.
            Return CSng(A / 255.0)
        End Get
    End Property

    Public ReadOnly Property fR() As Single
        Get
            Return CSng(R / 255.0)
        End Get
    End Property

    Public ReadOnly Property fG() As Single
        Get
            Return CSng(G / 255.0)
        End Get
    End Property

    Public ReadOnly Property fB() As Single
        Get
            Return CSng(B / 255.0)
        End Get
    End Property

#End Region

#Region "Methods"

    Public Function ToHex() As String
        ' X2 writes each byte as two uppercase hex digits, so alpha 255, red 16, green 0 and blue
        ' 171 give "#FF1000AB".
        Return $"#{A:X2}{R:X2}{G:X2}{B:X2}"
    End Function

    Public Overrides Function ToString() As String
        Return ToHex()
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Any object that is not a boxed ArgbColor, including Nothing, compares as not equal.
        Return TypeOf obj Is ArgbColor AndAlso Me = DirectCast(obj, ArgbColor)
    End Function

    Public Overrides Function GetHashCode() As Integer
        ' Byte.GetHashCode returns the byte's value; each step multiplies by 397 in a Long before
        ' XORing the next channel, and the result is converted by ToUncheckedInteger.
        Dim hashCode As Long = A.GetHashCode
        hashCode = (hashCode * 397L) Xor R.GetHashCode
        hashCode = (hashCode * 397L) Xor G.GetHashCode
        hashCode = (hashCode * 397L) Xor B.GetHashCode
        Return hashCode.ToUncheckedInteger
    End Function

    Public Shared Operator =(x As ArgbColor, y As ArgbColor) As Boolean
        Return x.A = y.A AndAlso x.R = y.R AndAlso x.G = y.G AndAlso x.B = y.B
    End Operator

    Public Shared Operator <>(x As ArgbColor, y As ArgbColor) As Boolean
        Return Not (x = y)
    End Operator

    Public Shared Function Lerp(value1 As ArgbColor, value2 As ArgbColor, amount As Double) As ArgbColor
        ' Each channel is interpolated separately with MathHelper.Lerp, and the result is stored
        ' back into a Byte.
        Dim a As Byte = MathHelper.Lerp(value1.A, value2.A, amount)
        Dim r As Byte = MathHelper.Lerp(value1.R, value2.R, amount)
        Dim g As Byte = MathHelper.Lerp(value1.G, value2.G, amount)
        Dim b As Byte = MathHelper.Lerp(value1.B, value2.B, amount)
        Return New ArgbColor(a, r, g, b)
    End Function

    Public Shared Function FromColor4(r As Single, g As Single, b As Single, a As Single) As ArgbColor
        ' The arguments arrive in r, g, b, a order but are passed alpha first. CByte rounds half
        ' to even, so 0.5 * 255 = 127.5 becomes 128, and a product outside 0 to 255 throws
        ' OverflowException.
        Return New ArgbColor(CByte(a * 255.0!), CByte(r * 255.0!), CByte(g * 255.0!), CByte(b * 255.0!))
    End Function

    Public Shared Function FromColor3(r As Single, g As Single, b As Single) As ArgbColor
        Return New ArgbColor(CByte(r * 255.0!), CByte(g * 255.0!), CByte(b * 255.0!))
    End Function

    Public Shared Function FromNormalizedColor(a As Single, r As Single, g As Single, b As Single) As ArgbColor
        ' The conversion matches FromColor4, but here alpha is the first argument.
        Return New ArgbColor(CByte(a * 255.0!), CByte(r * 255.0!), CByte(g * 255.0!), CByte(b * 255.0!))
    End Function

    Public Shared Function FromHex(hex As String) As ArgbColor?
        ' Unlike the constructor, which turns an empty string into white, this returns Nothing so
        ' callers can tell that no color was given.
        If String.IsNullOrEmpty(hex) Then
            Return Nothing
        Else
            Return New ArgbColor(hex)
        End If
    End Function

    Public Shared Function GetLeastUsedColor(sourceColors As IEnumerable(Of String), usedColors As IEnumerable(Of String)) As String
        ' Both string lists are parsed into colors, and the chosen color is turned back into hex;
        ' an empty source list yields the default color with every channel zero.
        Dim result As ArgbColor = GetLeastUsedColor(sourceColors.Select(Function(x) New ArgbColor(x)).ToList(), usedColors.Select(Function(x) New ArgbColor(x)).ToList())
        Return result.ToHex
    End Function

    Public Shared Function GetLeastUsedColor(sourceColors As IEnumerable(Of ArgbColor), usedColors As IEnumerable(Of ArgbColor)) As ArgbColor
        ' For each source color, usedColors is scanned again to count equal entries. OrderBy is
        ' stable, so ties keep source order; for example, source {red, green} with used {red} puts
        ' green first because its count is 0.
        Dim orderedColors = From x In sourceColors
                            Let cnt = (From y In usedColors Where y = x).Count
                            Order By cnt
                            Select x

        Return orderedColors.FirstOrDefault
    End Function

#End Region

End Structure
End Namespace
