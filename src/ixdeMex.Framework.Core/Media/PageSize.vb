' Named paper sizes stored as width then height, with value equality. The numbers match
' millimetres converted at 72 units per inch: A4's 210 mm / 25.4 * 72 ≈ 595.3 is stored as 595,
' and Letter's 8.5 in * 72 gives 612. GovernmentLetter, Ledger and Crown have the larger number
' first, so they are wider than they are tall.
Namespace Media
''' <summary>
''' DIN ISO 216
''' </summary>
Public Structure PageSize
    ''' <summary>
    ''' DIN A0 / ISO 216 1189 mm x 841 mm </summary>
    Public Shared Property A0 As PageSize = New PageSize(2380D, 3368D)

    ''' <summary>
    ''' DIN A1 /ISO 216 594 mm x 841 mm </summary>
    Public Shared Property A1 As PageSize = New PageSize(1684D, 2380D)

    ''' <summary>
    ''' DIN A2 /ISO 216 420 mm x 594 mm </summary>
    Public Shared Property A2 As PageSize = New PageSize(1190D, 1684D)

    ''' <summary>
    ''' DIN A3 /ISO 216 297 mm x 420 mm </summary>
    Public Shared Property A3 As PageSize = New PageSize(842D, 1190D)

    ''' <summary>
    ''' DIN A4 /ISO 216 210 mm x 297 mm </summary>
    Public Shared Property A4 As PageSize = New PageSize(595D, 842D)

    ''' <summary>
    ''' DIN A5 /ISO 216 148 mm x 210 mm </summary>
    Public Shared Property A5 As PageSize = New PageSize(420D, 595D)

    ''' <summary>
    ''' Every preset is a settable Shared property, so assigning one replaces that size for all
    ''' later readers in the process.
    ''' </summary>
    Public Shared Property RA0 As PageSize = New PageSize(2438D, 3458D)
    Public Shared Property RA1 As PageSize = New PageSize(1729D, 2438D)
    Public Shared Property RA2 As PageSize = New PageSize(1219D, 1729D)
    Public Shared Property RA3 As PageSize = New PageSize(865D, 1219D)
    Public Shared Property RA4 As PageSize = New PageSize(609D, 865D)
    Public Shared Property RA5 As PageSize = New PageSize(431D, 609D)

    ''' <summary>
    ''' ISO 216 1,414 mm x 1,000 mm </summary>
    Public Shared Property B0 As PageSize = New PageSize(2835D, 4008D)

    ''' <summary>
    ''' ISO 216 1,000 mm x 707 mm </summary>
    Public Shared Property B1 As PageSize = New PageSize(2004D, 2835D)

    ''' <summary>
    ''' ISO 216 707 mm x 500 mm </summary>
    Public Shared Property B2 As PageSize = New PageSize(1417D, 2004D)

    ''' <summary>
    ''' ISO 216 500 mm x 353 mm </summary>
    Public Shared Property B3 As PageSize = New PageSize(1001D, 1417D)

    Public Shared Property B4 As PageSize = New PageSize(729D, 1032D)
    Public Shared Property B5 As PageSize = New PageSize(516D, 729D)
    Public Shared Property Quarto As PageSize = New PageSize(576D, 720D)
    Public Shared Property Foolscap As PageSize = New PageSize(576D, 936D)
    Public Shared Property Executive As PageSize = New PageSize(540D, 720D)
    Public Shared Property GovernmentLetter As PageSize = New PageSize(756D, 576D)

    ''' <summary>
    ''' 8.500" x 11" 216 mm x 279 mm </summary>
    Public Shared Property Letter As PageSize = New PageSize(612D, 792D)
    Public Shared Property Legal As PageSize = New PageSize(612D, 1008D)
    ''' <summary>
    ''' Ledger and Tabloid hold the same two numbers swapped, so they are unequal but share a hash
    ''' code.
    ''' </summary>
    Public Shared Property Ledger As PageSize = New PageSize(1224D, 792D)
    Public Shared Property Tabloid As PageSize = New PageSize(792D, 1224D)
    Public Shared Property Post As PageSize = New PageSize(1126D, 1386D)
    Public Shared Property Crown As PageSize = New PageSize(1440D, 1080D)
    Public Shared Property LargePost As PageSize = New PageSize(1188D, 1512D)
    Public Shared Property Demy As PageSize = New PageSize(1260D, 1584D)
    Public Shared Property Medium As PageSize = New PageSize(1296D, 1656D)
    Public Shared Property Royal As PageSize = New PageSize(1440D, 1800D)
    Public Shared Property Elephant As PageSize = New PageSize(1565D, 2016D)
    Public Shared Property DoubleDemy As PageSize = New PageSize(1692D, 2520D)
    Public Shared Property QuadDemy As PageSize = New PageSize(2520D, 3240D)
    Public Shared Property STMT As PageSize = New PageSize(396D, 612D)
    Public Shared Property Folio As PageSize = New PageSize(612D, 936D)
    ''' <summary>
    ''' Statement and STMT hold identical numbers, so = and Equals both report them equal.
    ''' </summary>
    Public Shared Property Statement As PageSize = New PageSize(396D, 612D)
    Public Shared Property Size10x14 As PageSize = New PageSize(720D, 1008D)

    ''' <summary>
    ''' Stores any width and height as given, including zero or negative values, and
    ''' Default(PageSize) is 0 by 0.
    ''' </summary>
    Public Sub New(width As Double, height As Double)
        _Width = width
        _Height = height
    End Sub

    Private _Width As Double

    Public ReadOnly Property Width As Double
        Get
            Return _Width
        End Get
    End Property

    Private _Height As Double

    Public ReadOnly Property Height As Double
        Get
            Return _Height
        End Get
    End Property

    Public Overrides Function GetHashCode() As Integer
        ' XOR is symmetric, so a size and its swapped form, such as 1224 x 792 and 792 x 1224,
        ' always produce the same hash.
        Return Width.GetHashCode() Xor Height.GetHashCode()
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        If obj Is Nothing OrElse Not TypeOf obj Is PageSize Then
            Return False
        Else
            ' Shared Equals uses Double.Equals, which treats NaN as equal to NaN; the = operator
            ' does not, but the two agree for ordinary numbers.
            Return PageSize.Equals(Me, DirectCast(obj, PageSize))
        End If
    End Function

    Public Overloads Shared Function Equals(size1 As PageSize, size2 As PageSize) As Boolean
        If size1.Width.Equals(size2.Width) Then
            Return size1.Height.Equals(size2.Height)
        Else
            Return False
        End If
    End Function

    Public Shared Operator =(size1 As PageSize, size2 As PageSize) As Boolean
        Return size1.Width = size2.Width AndAlso size1.Height = size2.Height
    End Operator

    Public Shared Operator <>(size1 As PageSize, size2 As PageSize) As Boolean
        Return Not size1 = size2
    End Operator
End Structure
End Namespace
