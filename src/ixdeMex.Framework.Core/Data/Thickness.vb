' Immutable four-sided measure such as a margin or padding. The shorter constructors chain to the
' four-value one, mirroring values across opposite sides. Width adds the horizontal sides and
' Height adds the vertical sides. Equality compares all four sides exactly.
Namespace Data
''' <summary>
''' Represents an object's element thickness (ex.: margin, padding)
''' </summary>
Public Structure Thickness
#Region " Constructor "
    Public Sub New(uniformLength As Double)
        Me.New(uniformLength, uniformLength)
    End Sub
    ''' <summary>
    ''' Left and right both take leftRight, and top and bottom both take topBottom: New Thickness(2,
    ''' 5) gives 2, 5, 2, 5, so Width is 4 and Height is 10.
    ''' </summary>
    Public Sub New(leftRight As Double, topBottom As Double)
        Me.New(leftRight, topBottom, leftRight, topBottom)
    End Sub
    Public Sub New(left As Double, top As Double, right As Double, bottom As Double)
        _Left = left
        _Top = top
        _Right = right
        _Bottom = bottom
    End Sub
#End Region

#Region " Public Properties "
    Private _Left As Double
    Public ReadOnly Property Left As Double
        Get
            Return _Left
        End Get
    End Property
    Private _Top As Double
    Public ReadOnly Property Top As Double
        Get
            Return _Top
        End Get
    End Property
    Private _Right As Double
    Public ReadOnly Property Right As Double
        Get
            Return _Right
        End Get
    End Property
    Private _Bottom As Double
    Public ReadOnly Property Bottom As Double
        Get
            Return _Bottom
        End Get
    End Property
    Public ReadOnly Property Width As Double
        Get
            Return Left + Right
        End Get
    End Property
    Public ReadOnly Property Height As Double
        Get
            Return Top + Bottom
        End Get
    End Property
#End Region

#Region " Public Methods "
    Public Overrides Function Equals(obj As Object) As Boolean
        ' A boxed Thickness is compared side by side through the = operator; any other type,
        ' including Nothing, is unequal.
        If Not (TypeOf obj Is Thickness) Then
            Return False
        Else
            Return Me = CType(obj, Thickness)
        End If
    End Function
    Public Overrides Function GetHashCode() As Integer
        ' XOR of the four side hashes keeps equal thicknesses on equal hashes, though the order of
        ' the sides does not affect the result.
        Return Left.GetHashCode Xor Top.GetHashCode Xor Right.GetHashCode Xor Bottom.GetHashCode
    End Function
#End Region

#Region " Operators "
    Public Shared Operator =(i1 As Thickness, i2 As Thickness) As Boolean
        Return (i1.Left = i2.Left AndAlso i1.Top = i2.Top AndAlso i1.Right = i2.Right AndAlso i1.Bottom = i2.Bottom)
    End Operator
    Public Shared Operator <>(i1 As Thickness, i2 As Thickness) As Boolean
        Return Not (i1 = i2)
    End Operator
#End Region

End Structure
End Namespace
