Namespace Validation

    ''' <summary>
    ''' Keeps the error messages of an object per property name and reports each property whose
    ''' errors changed through the callback given to the constructor.
    ''' </summary>
    Public Class ErrorManager
        Implements IErrorManager

        ''' <summary>
        ''' A property has an entry only while it has at least one message, because SetErrors routes
        ''' empty input to ClearErrors. HasErrors relies on this.
        ''' </summary>
        Private ReadOnly _Errors As New Dictionary(Of String, List(Of String))
        Private ReadOnly _OnErrorsChanged As Action(Of String)

        Public Sub New(onErrorsChanged As Action(Of String))
            _OnErrorsChanged = onErrorsChanged
        End Sub

        Public ReadOnly Property HasErrors As Boolean Implements IErrorManager.HasErrors
            Get
                Return _Errors.Count > 0
            End Get
        End Property

        Public Function GetErrors(propertyName As String) As IEnumerable Implements IErrorManager.GetErrors
            ' A Nothing or empty name returns the messages of all properties flattened into a new
            ' list.
            If String.IsNullOrEmpty(propertyName) Then Return _Errors.Values.SelectMany(Function(x) x).ToList()
            Dim list As List(Of String) = Nothing
            ' Returns the stored list itself, not a copy.
            If _Errors.TryGetValue(propertyName, list) Then Return list
            Return Enumerable.Empty(Of String)()
        End Function

        Public Sub SetErrors(propertyName As String, errors As IEnumerable(Of String)) Implements IErrorManager.SetErrors
            ' Nothing counts as no errors. ToList copies the input, so later changes to the
            ' caller's sequence do not reach the stored list.
            Dim list = If(errors, Enumerable.Empty(Of String)()).ToList()
            If list.Count = 0 Then
                ClearErrors(propertyName)
                Return
            End If
            _Errors(propertyName) = list
            ' The callback fires even when the new messages match the old ones.
            _OnErrorsChanged?.Invoke(propertyName)
        End Sub

        Public Sub ClearErrors(propertyName As String) Implements IErrorManager.ClearErrors
            ' The callback fires only when an entry was actually removed.
            If _Errors.Remove(propertyName) Then _OnErrorsChanged?.Invoke(propertyName)
        End Sub

    End Class

End Namespace
