' A required-value check: it rejects Nothing, blank strings, empty collections, empty date ranges
' and value types left at their default; every other value passes.
Imports ixdeMex.Framework.Core.Data

Namespace Validation

    Public Class RequiredValidator
        Inherits RuleValidatorBase

        ''' <summary>
        ''' A null or empty message falls back to the built-in Required resource text.
        ''' </summary>
        Public Sub New(message As String)
            Me.Message = If(String.IsNullOrEmpty(message), My.Resources.Validation.Required, message)
        End Sub

        ''' <summary>
        ''' The checks run in order and short-circuit; for example Integer 0 passes the first four
        ''' checks but equals the default, so it fails.
        ''' </summary>
        Protected Overrides Function IsValid(value As Object) As Boolean
            If value Is Nothing OrElse                                          ' can't have a null value
                IsInvalidString(value) OrElse                                   ' can't have empty or white spaces only string
                IsEmptyCollection(value) OrElse                                 ' can't have empty collection
                IsEmptyDateRange(value) OrElse                                  ' can't have empty date range 
                IsNullOrDefaultValue(value) Then                                ' can't have empty for default date and numbers

                Return False
            End If

            Return True

        End Function

        Protected Function IsInvalidString(value As Object) As Boolean
            Return TypeOf value Is String AndAlso String.IsNullOrWhiteSpace(CType(value, String))
        End Function

        ''' <summary>
        ''' Enumerates at most the first element; a non-empty string is IEnumerable too, but passes
        ''' here.
        ''' </summary>
        Protected Function IsEmptyCollection(value As Object) As Boolean
            Return TypeOf value Is IEnumerable AndAlso
                   Not DirectCast(value, IEnumerable).Cast(Of Object).Any()
        End Function

        Protected Function IsEmptyDateRange(value As Object) As Boolean
            If TypeOf value Is DateRange Then
                Return DirectCast(value, DateRange).IsEmpty
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' Creates the type's default and compares, so False, 0, an enum's zero value and
        ''' Date.MinValue all count as missing; Nothing also counts as missing.
        ''' </summary>
        Protected Function IsNullOrDefaultValue(value As Object) As Boolean

            If value Is Nothing Then
                Return True
            End If

            Dim valType As Type = value.GetType

            If valType.IsValueType Then
                Dim defaultValue As Object = Activator.CreateInstance(valType)
                Return Object.Equals(value, defaultValue)
            End If

            Return False

        End Function

    End Class


End Namespace
