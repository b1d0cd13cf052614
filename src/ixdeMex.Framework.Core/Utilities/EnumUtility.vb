' Lists and parses the values of an enum type T through [Enum].GetValues and [Enum].Parse. It also
' pairs each value with an attribute of a chosen type read from the value's field, and drops the
' values that lack one.
Namespace Utilities
    Public NotInheritable Class EnumUtility

        Private Sub New()

        End Sub

        ''' <summary>
        ''' Structure and IComparable do not limit T to enums; for a T that is not an enum,
        ''' [Enum].GetValues throws ArgumentException.
        ''' </summary>
        Public Shared Function GetValues(Of T As {Structure, IComparable})() As IEnumerable(Of T)
            Return [Enum].GetValues(GetType(T)).Cast(Of T)()
        End Function

        Public Shared Function GetValuesWithAttribute(Of TEnum As {Structure, IComparable}, TAttribute As Attribute)() As IEnumerable(Of (TEnum, TAttribute))
            ' Finds each value's field by its ToString name and does not read inherited
            ' attributes; the order follows GetValues.
            Return GetValues(Of TEnum).Select(Of (TEnum, TAttribute))(Function(x) (x, DirectCast(Attribute.GetCustomAttribute(x.GetType.GetMember(x.ToString())(0), GetType(TAttribute), False), TAttribute))).Where(Function(x) x.Item2 IsNot Nothing)
        End Function

        Public Shared Function ToArray(Of T As {Structure, IComparable})() As T()
            Return [Enum].GetValues(GetType(T)).Cast(Of T)().ToArray()
        End Function

        Public Shared Function ToList(Of T As {Structure, IComparable})() As List(Of T)
            Return [Enum].GetValues(GetType(T)).Cast(Of T)().ToList()
        End Function

        Public Shared Function FromString(Of T As {Structure, IComparable})(value As String, Optional ignoreCase As Boolean = False) As T
            Return DirectCast([Enum].Parse(GetType(T), value, ignoreCase), T)
        End Function

        ''' <summary>
        ''' Any exception from parsing returns fallbackValue instead, for example an unknown name,
        ''' Nothing or an empty string.
        ''' </summary>
        Public Shared Function FromString(Of T As {Structure, IComparable})(value As String, fallbackValue As T, Optional ignoreCase As Boolean = False) As T
            Try
                Return FromString(Of T)(value, ignoreCase)
            Catch ex As Exception
                Return fallbackValue
            End Try
        End Function
    End Class
End Namespace
