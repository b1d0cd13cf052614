' Fails a collection value when two of its items give the same key from the supplied getter, and
' stops at the first repeat.
Namespace Validation

    Public Class DistinctValidator
        Inherits RuleValidatorBase

        Private ReadOnly _Getter As Func(Of Object, Object)

        Public Sub New(getter As Func(Of Object, Object))
            If getter Is Nothing Then Throw New ArgumentNullException("getter")

            _Getter = getter

        End Sub

        Protected Overrides Function IsValid(value As Object) As Boolean
            ' A Nothing value or a value that is not enumerable throws instead of failing.
            Dim list = DirectCast(value, IEnumerable)

            'Create a set to maintain distinct values
            Dim distinctValues As New HashSet(Of Object)
            For Each item As Object In list
                Dim getterValue As Object = _Getter.Invoke(item)
                ' HashSet uses default equality, so keys without Equals overrides compare by
                ' reference.
                If Not distinctValues.Add(getterValue) Then
                    Return False
                End If
            Next
            Return True
        End Function

    End Class

End Namespace
