' Groups the values of an enum type by SectionAttribute names and returns a dictionary from each
' section name to its list of values.
Namespace Core
    Public NotInheritable Class SectionHelper
        Private Sub New()

        End Sub
        Public Shared Function GetSections(Of T As {Structure, IComparable, IConvertible, IFormattable})() As IDictionary(Of String, IList(Of T))
            Dim inputType As Type = GetType(T)
            Dim sectionAttributeType As Type = GetType(SectionAttribute)
            ' The generic constraints admit any structure with these interfaces, so the enum check
            ' has to happen at run time.
            If inputType.IsEnum = False Then
                Throw New ArgumentException("T must be an enumerated type")
            End If
            Dim retVal As New Dictionary(Of String, IList(Of T))
            Dim sectionName As String = Nothing
            For Each val As T In [Enum].GetValues(inputType)
                Dim name As String = [Enum].GetName(inputType, val)
                Dim att As SectionAttribute = TryCast(Attribute.GetCustomAttribute(val.GetType.GetField(name), sectionAttributeType), SectionAttribute)
                ' A value without the attribute stays in the last section seen, and values before
                ' any attribute go under String.Empty. Enum.GetValues sorts values by their
                ' underlying number, so this carry-over follows numeric order rather than
                ' declaration order.
                If Not att Is Nothing Then
                    sectionName = att.Name
                End If
                If sectionName Is Nothing Then
                    sectionName = String.Empty
                End If
                If Not retVal.ContainsKey(sectionName) Then
                    retVal(sectionName) = New List(Of T)
                End If
                retVal(sectionName).Add(val)

            Next
            Return retVal
        End Function
    End Class
End Namespace
