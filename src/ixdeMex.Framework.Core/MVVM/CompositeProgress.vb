' Scales progress for one step of a multi-step job before forwarding it to a wrapped IProgress(Of
' Double); callers report within the current step, call Next to advance and Reset to return to
' step 1.
Namespace MVVM

    Public Class CompositeProgress : Implements IProgress(Of Double)

        Private ReadOnly _Source As IProgress(Of Double)
        Private ReadOnly _Count As Integer
        Private _Current As Integer

        Public Sub New(ByVal source As IProgress(Of Double), ByVal count As Integer)
            If source Is Nothing Then Throw New ArgumentNullException("source")
            If count <= 0 Then Throw New ArgumentOutOfRangeException("count", "must be greater than 0")

            _Source = source
            _Count = count
            Reset()
        End Sub

        Public ReadOnly Property Current As Integer
            Get
                Return _Current
            End Get
        End Property

        Public Sub Report(ByVal value As Double) Implements IProgress(Of Double).Report
            ' Weights the value by the fraction of steps reached; with count 4, on step 2 a report
            ' of 0.5 forwards 0.5 * 2 / 4 = 0.25.
            Dim v As Double = value * (CDbl(Current) / CDbl(_Count))
            _Source.Report(v)
        End Sub

        Public Sub [Next]()
            _Current += 1
        End Sub

        Public Sub Reset()
            _Current = 1
        End Sub

    End Class

End Namespace
