Namespace Data
''' <summary>
''' Struct for representing a range of dates. Internally, two DateTimes are used to store the range. The time portion of the DateTimes will always
''' be set to the min/max value for that date. For example, StartDate will be 12:00:00 AM (00:00:00) while EndDate will always be 11:59:59 PM (23:59:59). 
''' This is done so equality and containment checks can be done using only the date portion of the DateTimes.
''' </summary>
Public Structure DateRange

    ''' <summary>
    ''' The default value, with both dates at Date.MinValue.
    ''' </summary>
    Public Shared ReadOnly Property Empty As DateRange

    Private _StartDate As Date
    Private _EndDate As Date

    Public Property StartDate As Date
        Get
            Return _StartDate
        End Get
        Set(value As Date)
            ' The setters store values as given. Only the constructor moves times to the start and
            ' end of the day.
            _StartDate = value
        End Set
    End Property

    Public Property EndDate As Date
        Get
            Return _EndDate
        End Get
        Set(value As Date)
            _EndDate = value
        End Set
    End Property

    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' Compares dates only, so any range on 0001-01-01 counts as empty.
            Return Me = Empty
        End Get
    End Property

    Public ReadOnly Property TimeSpan As TimeSpan
        Get
            ' Example: 1 Jan to 3 Jan gives 2 days 23:59:59.
            Return EndDate - StartDate
        End Get
    End Property

    Public Sub New(range As DateTimeRange)
        Me.New(range.StartDateTime, range.EndDateTime)
    End Sub

    Public Sub New(startDate As Date, endDate As Date)
        ' No reordering is done here, unlike DateTimeRange, so start may end up after end.
        Me.StartDate = New Date(startDate.Year, startDate.Month, startDate.Day, 0, 0, 0)
        Me.EndDate = New Date(endDate.Year, endDate.Month, endDate.Day, 23, 59, 59)
    End Sub

    Public Overrides Function Equals(obj As Object) As Boolean
        Return TypeOf obj Is DateRange AndAlso Me = DirectCast(obj, DateRange)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return StartDate.Date.GetHashCode Xor EndDate.Date.GetHashCode
    End Function

    Public Shared Operator =(x As DateRange, y As DateRange) As Boolean
        ' Time parts are ignored. Only the dates are compared.
        Return x.StartDate.Date.Equals(y.StartDate.Date) AndAlso x.EndDate.Date.Equals(y.EndDate.Date)
    End Operator

    Public Shared Operator <>(x As DateRange, y As DateRange) As Boolean
        Return (x = y) = False
    End Operator

    Public Function Contains(targetDate As Date) As Boolean
        ' Both ends are inclusive. The start compares full times, the end compares dates only, so
        ' 23:59:59.5 on the end date is inside.
        If targetDate < StartDate Then
            Return False
        End If
        If targetDate.Date > EndDate.Date Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Creates a DateRange starting at a given TimeSpan from now until Now
    ''' </summary>
    Public Shared Function ToNow(timeSpan As TimeSpan) As DateRange
        Dim now = Date.Now
        ' Pass a negative span for a past start. FromDays(-7) gives seven days ago at 00:00:00 up
        ' to today at 23:59:59.
        Return New DateRange(now + timeSpan, now)
    End Function
End Structure
End Namespace
