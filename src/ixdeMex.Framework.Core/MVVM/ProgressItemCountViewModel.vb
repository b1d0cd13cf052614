' Tracks progress as a count of finished items against a total, exposing the count and the
' fraction done as notifying properties. Reset sets the total and zeroes the count; Report then
' adds increments.
Namespace MVVM

    Public Class ProgressItemCountViewModel : Inherits NotificationObject : Implements IProgress(Of Integer)

#Region "Properties"

#Region "CurrentCount"

        Private _CurrentCount As Integer

        Public Property CurrentCount As Integer
            Get
                Return _CurrentCount
            End Get
            Private Set(ByVal value As Integer)
                Me.SetValue(_CurrentCount, value, Nothing, "CurrentCount", False)
            End Set
        End Property

#End Region

#Region "TotalCount"

        Private _TotalCount As Integer

        Public Property TotalCount As Integer
            Get
                Return _TotalCount
            End Get
            Private Set(ByVal value As Integer)
                Me.SetValue(_TotalCount, value, Nothing, "TotalCount", False)
            End Set
        End Property

#End Region

        Private _Percent As Double

        Public Property Percent As Double
            Get
                Return _Percent
            End Get
            Private Set(ByVal value As Double)
                Me.SetValue(_Percent, value, Nothing, "Percent", False)
            End Set
        End Property

#End Region

        ''' <summary>
        ''' The value is an increment, not a running total: with TotalCount 10, reports of 3 then 2
        ''' give CurrentCount 5 and Percent 0.5.
        ''' </summary>
        Public Sub Report(value As Integer) Implements IProgress(Of Integer).Report
            Me.CurrentCount += value
            ' Percent is a 0 to 1 fraction; with TotalCount 0, the default, the Double division
            ' gives NaN or Infinity rather than throwing.
            Percent = CDbl(CurrentCount) / CDbl(TotalCount)
        End Sub

        Public Sub Reset(Optional totalCountValue As Integer = 0)
            TotalCount = totalCountValue
            CurrentCount = 0
            Percent = 0
        End Sub

    End Class

End Namespace
