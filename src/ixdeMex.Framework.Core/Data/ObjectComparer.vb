Imports System
Imports System.Collections.Generic

Namespace Data

''' <summary>
''' Provides comparison logic for any two given <see cref="Object"/> values.
''' </summary>
''' <remarks>
''' <para>
''' This is useful when comparing an <see cref="Object"/> typed value read from one data source
''' with another of a different origin.
''' </para>
''' <example>
''' <para>
''' Sorting of a collection of <see cref="Object"/> values:
''' </para>
''' <code>
''' ' Given a list of objects to sort
''' Dim items As New List(Of Object)
''' items.Add("HELLO")
''' items.Add("WORLD")
''' items.Add(1)
''' items.Add(0)
'''
''' items.Sort(AddressOf ObjectComparer.Compare)
''' </code>
''' <para>
''' Comparison of two object values:
''' </para>
''' <code>
''' ' Given a list of objects to compare
''' Dim item1 As Object = "HELLO"
''' Dim item2 As Object = "WORLD"
'''
''' Dim result As Integer = ObjectComparer.Compare(item1, item2)
''' </code>
''' </example>
''' </remarks>
Public NotInheritable Class ObjectComparer

    ' /// <summary>
    ' /// Compares a value <paramref name="valueX"/> of a given <see cref="Object"/> with
    ' /// another value <paramref name="valueY"/>.
    ' /// </summary>
    ' /// <param name="valueX">The value to compare with <paramref name="valueY"/></param>
    ' /// <param name="valueY">The value to compare with <paramref name="valueX"/></param>
    ' /// <returns>
    ' /// Returns -1 if <paramref name="valueX"/> is less than <paramref name="valueY"/>, and
    ' /// 1 if <paramref name="valueX"/> is more than <paramref name="valueY"/>, otherwise 0
    ' /// if both values are equal.
    ' /// </returns>
    Public Shared Function Compare(valueX As Object, valueY As Object) As Integer
        Dim comparableX As IComparable = TryCast(valueX, IComparable)
        Dim comparableY As IComparable = TryCast(valueY, IComparable)

        ' If x is not comparable...
        If comparableX Is Nothing Then
            ' ...then both are equal when y is not comparable either.
            If comparableY Is Nothing Then
                ' Two values that are not IComparable, including two Nothing values, compare as
                ' equal.
                Return 0
            End If

            ' Values that are not comparable sort before comparable ones.
            Return -1

        End If

        ' If x is comparable but y is not, then x is more than y
        If comparableY Is Nothing Then Return 1

        ' Get both types
        Dim typeX As Type = valueX.[GetType]()
        ' Values of different types are never compared by value: 1 as Integer and 1 as Long are
        ' unequal and are ordered by their types alone.
        Dim typeY As Type = valueY.[GetType]()

        ' Check if x and y are of the same type
        If Not typeX.Equals(typeY) Then
            ' No so compare the hashcode of both types
            Dim val As Integer = typeX.GetHashCode().CompareTo(typeY.GetHashCode())

            ' If the hashcode is equal, then compare types by name
            Return If(val <> 0, val, String.CompareOrdinal(typeX.Name, typeY.Name))
        End If

        ' Callers should test only the sign, because CompareTo and the ordinal name comparison can
        ' return values other than -1 and 1.
        Return comparableX.CompareTo(comparableY)

    End Function ' Compare

End Class ' ObjectComparer

End Namespace
