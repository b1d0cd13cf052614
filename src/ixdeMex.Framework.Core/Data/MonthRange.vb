' Represents a span of whole calendar months, from midnight on the first day of a start month to
' 23:59:59 on the last day of an end month. Every constructor snaps its inputs to those bounds,
' and the FromDates factories also put the two dates in order. Equality and hashing look only at
' the date parts of both ends, and the default value serves as Empty. Queries test membership by
' month or by instant, and Combine returns a new range that reaches a further month.
Imports System.ComponentModel

Namespace Data

''' <summary>
''' using full month ranges only
''' </summary>
''' <remarks></remarks>
Public Structure MonthRange

#Region " Private Fields "

    ''' <summary>
    ''' Never assigned, so it holds the default structure, whose two ends are both Date.MinValue.
    ''' </summary>
    Private Shared _Empty As MonthRange

#End Region

#Region " Constructors & Factory"

    Public Shared Function FromDates(startYear As Integer, startMonth As Integer, endYear As Integer, endMonth As Integer) As MonthRange
        Dim startDate As New Date(startYear, startMonth, 1)
        Dim endDate As New Date(endYear, endMonth, 1)
        Return FromDates(startDate, endDate)
    End Function

    Public Shared Function FromDates(startDate As Date, endDate As Date) As MonthRange
        ' Dates in the wrong order are swapped, e.g. a June start and a March end give March
        ' through June; the constructors themselves do not reorder.
        If startDate <= endDate Then
            Return New MonthRange(startDate, endDate)
        Else ' swap dates
            Return New MonthRange(endDate, startDate)
        End If
    End Function

#End Region

#Region " Public Properties "

    Public Shared ReadOnly Property Empty As MonthRange
        Get
            Return _Empty
        End Get
    End Property

    Public Property StartMonth As Date
    Public Property EndMonth As Date

    Public ReadOnly Property IsEmpty As Boolean
        Get
            ' True only for a value equal to the default, with both ends on Date.MinValue's date.
            ' A range built by a constructor over January of year 1 ends on the 31st, so it is not
            ' Empty.
            Return (Me = Empty)
        End Get
    End Property

    Public ReadOnly Property IsSingleMonth As Boolean
        Get
            ' Compares only the year and month of the two ends, so any non-empty range whose start
            ' and end fall in the same month counts, e.g. New(2021, 5).
            If True _
              AndAlso (Not IsEmpty _
                       AndAlso StartMonth.Year = EndMonth.Year _
                       AndAlso StartMonth.Month = EndMonth.Month) Then Return True
            Return False
        End Get
    End Property

    Public ReadOnly Property TimeSpan As TimeSpan
        Get
            ' For the single month February 2020 this is 28 days 23:59:59, one second short of the
            ' month's 29 days.
            Return EndMonth - StartMonth
        End Get
    End Property

#End Region

#Region " Constructors "

    Public Sub New(year As Integer, month As Integer)


        Me.StartMonth = New Date(year, month, 1, 0, 0, 0)
        ' DaysInMonth accounts for leap years: New(2020, 2) ends on February 29 at 23:59:59, and
        ' New(2021, 2) on February 28.
        Me.EndMonth = New Date(year, month, Date.DaysInMonth(year, month), 23, 59, 59)

    End Sub

    Public Sub New(startYear As Integer, startMonth As Integer, endYear As Integer, endMonth As Integer)
        Me.StartMonth = New Date(startYear, startMonth, 1, 0, 0, 0)
        Me.EndMonth = New Date(endYear, endMonth, Date.DaysInMonth(endYear, endMonth), 23, 59, 59)
    End Sub

    Public Sub New(range As DateRange)
        Me.New(range.StartDate, range.EndDate)
    End Sub

    Public Sub New(range As DateTimeRange)
        Me.New(range.StartDateTime, range.EndDateTime)
    End Sub

    Public Sub New(startDate As Date, endDate As Date)
        Me.StartMonth = New Date(startDate.Year, startDate.Month, 1, 0, 0, 0)
        ' The day of month and time of day of the inputs are discarded, e.g. a start of March 17
        ' becomes March 1 at 00:00:00.
        Me.EndMonth = New Date(endDate.Year, endDate.Month, Date.DaysInMonth(endDate.Year, endDate.Month), 23, 59, 59)
    End Sub

#End Region

#Region " Overrides & Operators "

    Public Overrides Function Equals(obj As Object) As Boolean
        Return TypeOf obj Is MonthRange AndAlso (Me = DirectCast(obj, MonthRange))
    End Function

    ' '' <summary>
    ' '' need to implement when overloading equality operator
    ' '' </summary>
    ' '' <returns></returns>
    Public Overrides Function GetHashCode() As Integer
        ' Hashes the same date parts that = compares, so equal ranges give equal hash codes.
        Return StartMonth.Date.GetHashCode Xor EndMonth.Date.GetHashCode
    End Function

    Public Shared Operator =(x As MonthRange, y As MonthRange) As Boolean
        ' Only date parts are compared, so ends that differ only by time of day are equal.
        Return (x.StartMonth.Date.Equals(y.StartMonth.Date) _
            AndAlso x.EndMonth.Date.Equals(y.EndMonth.Date))
    End Operator

    Public Shared Operator <>(x As MonthRange, y As MonthRange) As Boolean
        Return Not (x = y)
    End Operator


#End Region

#Region " Methods "

    Public Function StartsOn(year As Integer, month As Integer) As Boolean
        ' The month matters only once the year matches; otherwise the answer is False.
        If StartMonth.Year = year Then Return StartMonth.Month = month Else Return False
    End Function

    Public Function EndsOn(year As Integer, month As Integer) As Boolean
        If EndMonth.Year = year Then Return EndMonth.Month = month Else Return False
    End Function

    Public Function Contains(year As Integer, month As Integer) As Boolean
        ' Years outside the range fail first, and in the boundary years the month is checked
        ' against that end. For March 2020 to June 2021, (2020, 2) is False, (2020, 12) True and
        ' (2021, 7) False.
        If year < StartMonth.Year Then Return False
        If year > EndMonth.Year Then Return False

        If year = StartMonth.Year AndAlso month < StartMonth.Month Then Return False
        If year = EndMonth.Year AndAlso month > EndMonth.Month Then Return False

        Return True
    End Function

    Public Function Contains(targetDate As Date) As Boolean
        ' Both ends are inclusive: the first instant of the start month and 23:59:59 on the last
        ' day both count.
        Return StartMonth <= targetDate AndAlso Not EndMonth < targetDate
    End Function

    ''' <summary>
    ''' extends the range to include the month and year passed in:
    ''' a month on or before the start becomes the new start, otherwise the range ends with that month.
    ''' </summary>
    Public Function Combine(year As Integer, month As Integer) As MonthRange
        Dim targetStartDate As New Date(year, month, 1, 0, 0, 0)

        ' Because StartMonth sits at midnight on the 1st, the start month itself passes this test
        ' and leaves the range unchanged. For March to June 2021, Combine(2021, 1) gives January
        ' to June, and Combine(2021, 8) gives March to August.
        If targetStartDate <= StartMonth Then ' check if we are forcing a new start month
            Return New MonthRange(targetStartDate, EndMonth)
        Else
            Return New MonthRange(StartMonth, targetStartDate)
        End If

    End Function

#End Region

End Structure

End Namespace
