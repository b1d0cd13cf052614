' Calls one callback whenever a chosen property changes on any of several INotifyPropertyChanged
' objects; Observe registers target and name pairs, and Clear detaches every handler and forgets
' them all.
Imports System.ComponentModel

Namespace MVVM

    Public Class PropertyChangedObserver

        Private ReadOnly _RaisePropertyChangedMethod As Action
        Public Sub New(ByVal raisePropertyChangedMethod As Action)
            If raisePropertyChangedMethod Is Nothing Then
                Throw New ArgumentNullException("raisePropertyChangedMethod")
            End If

            _RaisePropertyChangedMethod = raisePropertyChangedMethod
        End Sub

        Private ReadOnly _Items As New Dictionary(Of INotifyPropertyChanged, HashSet(Of String))
        Public Sub Observe(ByVal target As INotifyPropertyChanged, ByVal propertyName As String)
            Dim existing As HashSet(Of String) = Nothing
            ' Repeat calls for a known target only extend its name set, so its handler is never
            ' attached twice, and a duplicate name is ignored by the HashSet.
            If _Items.TryGetValue(target, existing) Then
                existing.Add(propertyName)
            Else
                _Items(target) = New HashSet(Of String) From {propertyName}
                AddHandler target.PropertyChanged, AddressOf OnTargetPropertyChanged
            End If
        End Sub

        Private Sub OnTargetPropertyChanged(ByVal sender As Object, ByVal e As PropertyChangedEventArgs)
            Dim target As INotifyPropertyChanged = DirectCast(sender, INotifyPropertyChanged)
            Dim properties As HashSet(Of String) = Nothing
            ' Names are matched exactly, so an event with a null or empty name, often used to mean
            ' all properties, triggers the callback only if that name was registered.
            If _Items.TryGetValue(target, properties) AndAlso properties.Contains(e.PropertyName) Then
                _RaisePropertyChangedMethod.Invoke()
            End If
        End Sub

        Public Sub Clear()
            For Each target As INotifyPropertyChanged In _Items.Keys
                RemoveHandler target.PropertyChanged, AddressOf OnTargetPropertyChanged
            Next
            _Items.Clear()
        End Sub

    End Class

End Namespace
