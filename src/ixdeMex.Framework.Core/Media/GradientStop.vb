' Pairs an ArgbColor with a Double offset; LinearGradient sorts these pairs and blends between
' them. Every constructor chains into the colour-and-offset one, and equality compares colour and
' offset exactly.
Imports ixdeMex.Framework.Core.Utilities

Namespace Media
Public Structure GradientStop
  Public Sub New(color As String, offset As Double)
    Me.New(New ArgbColor(color), offset)
  End Sub

  Public Sub New(a As Byte, r As Byte, g As Byte, b As Byte, offset As Double)
    Me.New(New ArgbColor(a, r, g, b), offset)
  End Sub

  Public Sub New(r As Byte, g As Byte, b As Byte, offset As Double)
    Me.New(New ArgbColor(r, g, b), offset)
  End Sub

  Public Sub New(color As ArgbColor, offset As Double)
    _Color = color
    _Offset = offset
  End Sub

  Private _Color As ArgbColor

  Public ReadOnly Property Color As ArgbColor
    Get
      Return _Color
    End Get
  End Property

  Private _Offset As Double

  Public ReadOnly Property Offset As Double
    Get
      Return _Offset
    End Get
  End Property

  Public Overrides Function ToString() As String
    ' The offset is formatted with the current culture, so the decimal separator can vary.
    Return String.Format("{0}:{1}", Color.ToHex(), Offset)
  End Function

  Public Overrides Function Equals(obj As Object) As Boolean
    Return TypeOf obj Is GradientStop AndAlso Me = CType(obj, GradientStop)
  End Function

  Public Overrides Function GetHashCode() As Integer
    ' Multiplying by 397L widens the product to Long, so the multiply cannot overflow before
    ' ToUncheckedInteger receives it.
    Return (Color.GetHashCode() * 397L Xor Offset.GetHashCode()).ToUncheckedInteger()
  End Function

  Public Shared Operator =(x As GradientStop, y As GradientStop) As Boolean
    ' Offsets are compared with Double =, so a NaN offset never equals anything.
    Return x.Color = y.Color AndAlso x.Offset = y.Offset
  End Operator

  Public Shared Operator <>(x As GradientStop, y As GradientStop) As Boolean
    Return Not x = y
  End Operator
End Structure
End Namespace
