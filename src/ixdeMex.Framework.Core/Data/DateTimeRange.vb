' Holds a start and an end date-time, which the constructor keeps in ascending order. Empty is the
' default value, with both ends at Date.MinValue. IsEmpty tests exact equality with it, so any
' range from MinValue to MinValue is empty. Equality and the hash use both ends exactly.
Namespace Data
Public Structure DateTimeRange
    Private _StartDateTime As Date
    Private _EndDateTime As Date

    Public Shared ReadOnly Property Empty As DateTimeRange

    ''' <summary>
    ''' The setters assign directly and do not reorder the ends.
    ''' </summary>
    Public Property StartDateTime As Date
        Get
            Return _StartDateTime
        End Get
        Set(value As Date)
            _StartDateTime = value
        End Set
    End Property

    Public Property EndDateTime As Date
        Get
            Return _EndDateTime
        End Get
        Set(value As Date)
            _EndDateTime = value
        End Set
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            Return Me = Empty
        End Get
    End Property

    Public ReadOnly Property Range As TimeSpan
        Get
            ' An empty range reports a zero length.
            If IsEmpty Then
                Return TimeSpan.Zero
            Else
                Return EndDateTime - StartDateTime
            End If
        End Get
    End Property

    Public Sub New(range As DateRange)
        ' From a DateRange this spans 00:00:00 on its start date to 23:59:59 on its end date.
        Me.New(range.StartDate, range.EndDate)
    End Sub

    Public Sub New(startDateTime As Date, endDateTime As Date)
        ' Reversed arguments are swapped, so (10:00, 08:00) stores 08:00–10:00; equal arguments
        ' give a zero-length range.
        If startDateTime < endDateTime Then
            Me.StartDateTime = startDateTime
            Me.EndDateTime = endDateTime
        Else
            Me.StartDateTime = endDateTime
            Me.EndDateTime = startDateTime
        End If
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Return TypeOf obj Is DateTimeRange AndAlso Me = DirectCast(obj, DateTimeRange)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return StartDateTime.GetHashCode Xor EndDateTime.GetHashCode
    End Function

    Public Shared Operator =(x As DateTimeRange, y As DateTimeRange) As Boolean
        Return (x.StartDateTime.Equals(y.StartDateTime) AndAlso (x.EndDateTime.Equals(y.EndDateTime)))
    End Operator

    Public Shared Operator <>(x As DateTimeRange, y As DateTimeRange) As Boolean
        Return (x = y) = False
    End Operator

    Public Overrides Function ToString() As String
        Return String.Format("{0} - {1}", StartDateTime, EndDateTime)
    End Function
End Structure
End Namespace
