' A read-only collection of gradient stops that maps a number to a colour. The constructors sort
' the stops by descending offset once. GetColorForValue walks that order to find the two stops
' around a value and blends them with ArgbColor.Lerp, and enumeration, equality and hashing all
' see the same sorted order.
Namespace Media
Public Class LinearGradient
  Implements ICollection(Of GradientStop)

  Public Sub New(ParamArray stops As GradientStop())
    If stops Is Nothing Then Throw New ArgumentNullException(NameOf(stops))
    ' OrderByDescending is stable, so stops with equal offsets keep their input order.
    _Stops = stops.OrderByDescending(Function(x) x.Offset).ToArray()
  End Sub

  Public Sub New(stops As IEnumerable(Of GradientStop))
    If stops Is Nothing Then Throw New ArgumentNullException(NameOf(stops))
    _Stops = stops.OrderByDescending(Function(x) x.Offset).ToArray()
  End Sub

  Public Sub New(singleColor As ArgbColor)
    ' Because there is a single stop at offset 0, GetColorForValue returns singleColor for every
    ' value.
    _Stops = New GradientStop() {New GradientStop(singleColor, 0)}
  End Sub

  ''' <summary>
  ''' A value above the highest offset gets the top stop's colour, and a value below the lowest
  ''' offset gets the last stop's colour. For offsets [1.0, 0.0] and value 0.25, i = 0 fails both
  ''' tests. At i = 1, 0.25 &gt; 0.0, so percent = (0.25 - 1.0) / (0.0 - 1.0) = 0.75, measured from
  ''' the higher stop.
  ''' </summary>
  Public Function GetColorForValue(value As Double) As ArgbColor
    If _Stops.Length = 0 Then Return New ArgbColor(0, 0, 0, 0)
    For i As Integer = 0 To _Stops.Length - 1
      Dim curStop = _Stops(i)
      If value = curStop.Offset Then
        Return curStop.Color
      End If
      If value > curStop.Offset Then
        If i = 0 Then Return curStop.Color
        Dim lastStop = _Stops(i - 1)
        ' To reach this line, lastStop.Offset > value > curStop.Offset must hold, so the divisor
        ' is never zero.
        Dim percent = (value - lastStop.Offset) / (curStop.Offset - lastStop.Offset)
        Return ArgbColor.Lerp(lastStop.Color, curStop.Color, percent)
      End If
    Next
    Return _Stops(_Stops.Length - 1).Color
  End Function

  Private ReadOnly _Stops As GradientStop()

  Public ReadOnly Property Count As Integer Implements ICollection(Of GradientStop).Count
    Get
      Return _Stops.Length
    End Get
  End Property

  Public ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of GradientStop).IsReadOnly
    Get
      Return True
    End Get
  End Property

  Public Function Contains(item As GradientStop) As Boolean Implements ICollection(Of GradientStop).Contains
    Return _Stops.Contains(item)
  End Function

  Public Sub CopyTo(ByVal array() As GradientStop, ByVal arrayIndex As Integer) Implements ICollection(Of GradientStop).CopyTo
    _Stops.CopyTo(array, arrayIndex)
  End Sub

  Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
    Return _Stops.GetEnumerator()
  End Function

  ''' <summary>
  ''' Add, Clear and Remove can only be reached through ICollection(Of GradientStop), and there they
  ''' throw NotSupportedException.
  ''' </summary>
  Private Sub Add(ByVal item As GradientStop) Implements ICollection(Of GradientStop).Add
    Throw New NotSupportedException()
  End Sub

  Private Sub Clear() Implements ICollection(Of GradientStop).Clear
    Throw New NotSupportedException()
  End Sub

  Private Function Remove(item As GradientStop) As Boolean Implements ICollection(Of GradientStop).Remove
    Throw New NotSupportedException()
  End Function

  Public Overrides Function Equals(obj As Object) As Boolean
    Return TypeOf obj Is LinearGradient AndAlso Me = DirectCast(obj, LinearGradient)
  End Function

  Public Overrides Function GetHashCode() As Integer
    Dim hash As Long = 17
    For Each gradientStop In _Stops
      ' The 31-bit mask keeps hash non-negative and below 2^31, so hash * 31 fits in Long and CInt
      ' never overflows.
      hash = (hash * 31 + EqualityComparer(Of GradientStop).Default.GetHashCode(gradientStop)) And &H7FFFFFFFL
    Next
    Return CInt(hash)
  End Function

  Public Shared Operator =(x As LinearGradient, y As LinearGradient) As Boolean
    If x Is Nothing OrElse y Is Nothing Then Return x Is y
    ' Compares the stops one by one in sorted order, so gradients built from the same
    ' distinct-offset stops in a different input order are equal.
    Return CType(x, IEnumerable(Of GradientStop)).SequenceEqual(y)
  End Operator

  Public Shared Operator <>(x As LinearGradient, y As LinearGradient) As Boolean
    Return Not x = y
  End Operator

  Public Iterator Function GetEnumerator() As IEnumerator(Of GradientStop) Implements IEnumerable(Of GradientStop).GetEnumerator
    For Each gradientStop In _Stops
      Yield gradientStop
    Next
  End Function
End Class
End Namespace
