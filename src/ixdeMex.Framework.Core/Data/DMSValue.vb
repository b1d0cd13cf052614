' Parses a degrees-minutes-seconds string such as 12-30-15.5 into its three parts and compares
' such values. The constructor runs Parse once. Parse sets the properties and IsValid only when
' every part is in range; otherwise all stay zero and IsValid stays False. Equality requires both
' sides to be valid. The ordering operators compare degrees, then minutes, then seconds, without
' checking validity.
Namespace Data
Public Class DMSValue
    Implements IEquatable(Of DMSValue)

    Public Sub New(dms As String)
        Parse(dms)
    End Sub

    Public Property IsValid As Boolean
        Get
            Return _IsValid
        End Get
        Protected Set(value As Boolean)
            _IsValid = value
        End Set
    End Property

    Public Property Degrees As Integer
        Get
            Return _Degrees
        End Get
        Protected Set(value As Integer)
            _Degrees = value
        End Set
    End Property

    Public Property Minutes As Integer
        Get
            Return _Minutes
        End Get
        Protected Set(value As Integer)
            _Minutes = value
        End Set
    End Property

    Public Property Seconds As Double
        Get
            Return _Seconds
        End Get
        Protected Set(value As Double)
            _Seconds = value
        End Set
    End Property

    Private _IsValid As Boolean
    Private _Degrees As Integer
    Private _Minutes As Integer
    Private _Seconds As Double

    Protected Sub Parse(dms As String)
        If String.IsNullOrEmpty(dms) = False Then
            ' A leading minus only negates the degrees. Example: -12-30-15.5 gives Degrees -12,
            ' Minutes 30 and Seconds 15.5.
            Dim isNegative = (dms.Substring(0, 1) = "-")
            ' Trim strips hyphens at both ends, so the sign is not read as an empty first part.
            dms = dms.Trim("-"c)
            Dim values = dms.Split("-"c)
            ' Fewer than three parts leaves the value invalid; parts after the third are ignored.
            If values.Length >= 3 Then
                Dim degrees As Integer
                ' A part that fails to parse leaves its variable at 0, so 12-x-5 reads as 12-0-5.
                Integer.TryParse(values(0), degrees)
                Dim minutes As Integer
                Integer.TryParse(values(1), minutes)
                Dim seconds As Double
                ' Parsed with the invariant culture, so the decimal separator is always '.'.
                Double.TryParse(values(2), Global.System.Globalization.NumberStyles.Float Or Global.System.Globalization.NumberStyles.AllowThousands, Global.System.Globalization.CultureInfo.InvariantCulture, seconds)
                ' Example: 12-60-0 has minutes out of range, so nothing is assigned.
                If (degrees >= 360) OrElse (minutes >= 60) OrElse (seconds >= 60) Then
                    'if any one is invalid, possible illegal values
                Else
                    Me.Degrees = If(isNegative, -degrees, degrees)
                    Me.Minutes = minutes
                    Me.Seconds = seconds
                    Me.IsValid = True
                End If
            End If
        End If
    End Sub

    Public Overloads Function Equals(other As DMSValue) As Boolean Implements IEquatable(Of DMSValue).Equals
        If other Is Nothing Then
            Return False
        ElseIf other Is Me Then
            Return True
        Else
            ' Two distinct invalid instances are never equal, even when their fields match.
            Return (IsValid AndAlso other.IsValid AndAlso Me.Degrees = other.Degrees AndAlso Me.Minutes = other.Minutes AndAlso Me.Seconds = other.Seconds)

        End If
    End Function

    ''' <summary>
    ''' Equal values have equal fields, so they hash alike.
    ''' </summary>
    Public Overrides Function GetHashCode() As Integer
        Return Me.IsValid.GetHashCode Xor
               Me.Degrees.GetHashCode Xor
               Me.Minutes.GetHashCode Xor
               Me.Seconds.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        ' Nothing and objects of other types give False.
        If TypeOf obj Is DMSValue Then
            Return Me.Equals(DirectCast(obj, DMSValue))
        Else
            Return False
        End If
    End Function

    Public Shared Operator <>(dms1 As DMSValue, dms2 As DMSValue) As Boolean
        Return (dms1 = dms2) = False
    End Operator

    ''' <summary>
    ''' Object.Equals returns True when both sides are Nothing and False when only one is, before it
    ''' calls Equals.
    ''' </summary>
    Public Shared Operator =(dms1 As DMSValue, dms2 As DMSValue) As Boolean
        Return Object.Equals(dms1, dms2)
    End Operator

    Public Shared Operator <(dms1 As DMSValue, dms2 As DMSValue) As Boolean
        ' Nothing on either side throws here.
        If dms1.Degrees <> dms2.Degrees Then
            Return dms1.Degrees < dms2.Degrees
        ElseIf dms1.Minutes <> dms2.Minutes Then
            Return dms1.Minutes < dms2.Minutes
        Else
            Return dms1.Seconds < dms2.Seconds
        End If
    End Operator

    Public Shared Operator >(dms1 As DMSValue, dms2 As DMSValue) As Boolean
        If dms1.Degrees <> dms2.Degrees Then
            Return dms1.Degrees > dms2.Degrees
        ElseIf dms1.Minutes <> dms2.Minutes Then
            Return dms1.Minutes > dms2.Minutes
        Else
            Return dms1.Seconds > dms2.Seconds
        End If
    End Operator

    Public Shared Operator <=(dms1 As DMSValue, dms2 As DMSValue) As Boolean
        ' Distinct invalid values are never equal, so for them <= and >= reduce to the strict
        ' comparisons.
        If dms1 = dms2 Then Return True
        Return dms1 < dms2
    End Operator

    Public Shared Operator >=(dms1 As DMSValue, dms2 As DMSValue) As Boolean
        If dms1 = dms2 Then Return True
        Return dms1 > dms2
    End Operator
End Class
End Namespace
