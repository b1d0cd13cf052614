Option Infer On

Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports ixdeMex.Framework.Core.Utilities
Imports System.Runtime.CompilerServices

Namespace Data
Public Module StringExtensions

    ''' <summary>
    ''' Format a string to support (angle) bracket objects reflection. We are using
    ''' (angle) brackets (rather then "standard curly brackets) so
    ''' it keep using the original string.format easy to use.
    ''' </summary>
    ''' <param name="formatString"></param>
    ''' <param name="anObject"></param>
    ''' <returns></returns>
    Public Function Format(formatString As String, anObject As Object) As String
        ' Formatted members get Nothing as IFormatProvider, which the standard numeric and date
        ' ToString overloads treat as the current culture.
        Return Format(formatString, anObject, Nothing)
    End Function
    ''' <summary>
    ''' Format a string to support (angle) bracket objects reflection. We are using
    ''' (angle) brackets (rather then "standard curly brackets) so
    ''' it keep using the original string.format easy to use.
    ''' </summary>
    ''' <param name="formatString"></param>
    ''' <param name="anObject"></param>
    ''' <param name="formatProvider"></param>
    ''' <returns></returns>
    Public Function Format(formatString As String, anObject As Object, formatProvider As IFormatProvider) As String

        Dim destination As New StringBuilder
        ' anObject must not be Nothing. Its runtime type, not the declared type, decides which
        ' members resolve.
        Dim objectType = anObject.GetType

        ' Group 2 is the text between the brackets, e.g. "Total:N2" from "<Total:N2>". A token
        ' cannot contain '>'.
        Dim expr As New Regex("(<)([^>]+)(>)", RegexOptions.IgnoreCase)
        Dim matchResults As MatchCollection = expr.Matches(formatString)

        ' capture the last point in the formatString we have covered.
        Dim lastStartIndex As Integer = 0

        For Each m As Match In matchResults

            Dim groupZero = m.Groups(2)

            ' add the part of the formatString between the end of the last match and this one.
            Dim length As Integer = groupZero.Index - lastStartIndex - 1
            ' The -1 skips the opening '<'. For "Hi <Name>!", group 2 starts at 4, so 4 - 0 - 1 =
            ' 3 copies "Hi ".
            destination.Append(formatString.Substring(lastStartIndex, length))

            Dim whatMatched As String = groupZero.Value

            Dim memberName As String = String.Empty
            Dim memberFormat As String = String.Empty

            ' Only the first colon splits name from format, so "<Time:hh:mm>" gives the format
            ' "hh:mm".
            Dim dotIndex = whatMatched.IndexOf(":")
            If (dotIndex = -1) Then
                memberName = whatMatched
            Else
                memberName = whatMatched.Substring(0, dotIndex)
                memberFormat = whatMatched.Substring(dotIndex + 1)
            End If

            Dim memberType As Type = Nothing
            Dim memberValue As Object = Nothing
            'Check if the member is a property.
            Dim memberProperty = objectType.GetTypeInfo.DeclaredProperties.FirstOrDefault(Function(x) x.Name.Equals(memberName, StringComparison.CurrentCultureIgnoreCase))
            ' Properties match case-insensitively and win over fields. Only members declared on
            ' the runtime type itself are searched, not inherited ones.
            If (memberProperty IsNot Nothing) Then
                memberType = memberProperty.PropertyType
                memberValue = memberProperty.GetValue(anObject, Nothing)
            Else
                'Otherwise, check if the member is a field.
                Dim memberField = objectType.GetTypeInfo.GetDeclaredField(memberName)
                ' Field names, unlike property names, must match case exactly.
                If (memberField IsNot Nothing) Then
                    memberType = memberField.FieldType
                    memberValue = memberField.GetValue(anObject)
                End If
            End If

            If (memberType IsNot Nothing) Then

                Dim formatedMemberValue = String.Empty

                Dim toStringMethods = memberType.GetTypeInfo.DeclaredMethods.Where(Function(x) x.Name = "ToString")

                ' ToString overloads declared on the member's own type are preferred. With a
                ' format, the two-parameter (format, provider) overload is called. A Nothing value
                ' gives empty text, and a type without a matching overload falls back to the value's
                ' own ToString.
                If (memberValue Is Nothing) Then
                    formatedMemberValue = String.Empty
                ElseIf (memberFormat = String.Empty) Then
                    Dim plainMethod = toStringMethods.Where(Function(x) x.GetParameters.Length = 0).FirstOrDefault
                    formatedMemberValue = If(plainMethod Is Nothing, memberValue.ToString, TryCast(plainMethod.Invoke(memberValue, Nothing), String))
                Else
                    Dim formatMethod = toStringMethods.Where(Function(x) x.GetParameters.Length = 2).FirstOrDefault
                    If (formatMethod IsNot Nothing) Then
                        formatedMemberValue = TryCast(formatMethod.Invoke(memberValue, New Object() {memberFormat, formatProvider}), String)
                    ElseIf (TypeOf memberValue Is IFormattable) Then
                        formatedMemberValue = DirectCast(memberValue, IFormattable).ToString(memberFormat, formatProvider)
                    Else
                        formatedMemberValue = memberValue.ToString
                    End If
                End If

                destination.Append(formatedMemberValue)
            Else
                'Output the properties token when there is no match.
                destination.Append("<")
                ' The whole inner text, format suffix included, is written back, so "<Nope:N2>"
                ' stays unchanged.
                destination.Append(groupZero.Value)
                destination.Append(">")
            End If

            ' The +1 steps past the closing '>'. For "Hi <Name>!" this gives 4 + 4 + 1 = 9, so "!"
            ' is copied next.
            lastStartIndex = groupZero.Index + groupZero.Length + 1

        Next

        ' add the part of the formatString after the last match.
        If lastStartIndex < formatString.Length Then
            destination.Append(formatString.Substring(lastStartIndex))
        End If

        Return destination.ToString

    End Function

End Module
End Namespace
