' Create builds an empty BindableCollection and lets setupMethod fill and wire it up, returning
' disposables. It then wraps the collection as a read-only view whose disposal releases them.
Namespace Collections
  Public NotInheritable Class ManagedCollection

    Private Sub New()
    End Sub

    Public Shared Function Create(Of T)(setupMethod As Func(Of BindableCollection(Of T), IEnumerable(Of IDisposable))) _
      As IManagedCollection(Of T)

      Dim col = New BindableCollection(Of T)()
      Dim disposable = setupMethod(col)

      Return New DisposableReadOnlyBindableCollection(Of T)(col, disposable.ToArray())
    End Function

  End Class
End Namespace
