' Keeps a list of display/value options and a single selection that can be set either as an item
' or as a value, and keeps the two in step. Setting SelectedItem raises SelectedItemUpdated and
' then copies the item's value into the value field. Setting SelectedValue raises
' SelectedValueUpdated and then looks up the first item with an equal value. Each sync step writes
' the other backing field directly and raises that side's event itself, so the two setters never
' call each other. A value can be selected before its item exists, because the insert subscription
' picks the item up when it arrives. OptionItem, the extension module and the event-argument class
' supply the items, the builders and the old/new pair carried by both events.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.MVVM

Namespace Collections
  Public Class OptionCollection(Of T)
    Inherits BindableCollection(Of OptionItem(Of T))

    ''' <summary>
    ''' Creates a new instance of the <see cref="OptionCollection(Of T)"></see> class.
    ''' </summary>
    Public Sub New(Optional ByVal loadAll As Boolean = False, Optional ByVal exclusions As IEnumerable(Of T) = Nothing)
      ' With loadAll, T must be an enum type, since Enum.GetValues throws for any other type; each
      ' member's name becomes its display text.
      If (loadAll) Then
        For Each e As T In [Enum].GetValues(GetType(T))
          ' Exclusions are matched with Contains, so for an enum with members A, B, C and
          ' exclusions (A, C), only B is added; a Nothing list excludes nothing.
          If exclusions Is Nothing OrElse Not exclusions.Contains(e) Then
            Me.Add(e.ToString(), e)
          End If
        Next
      End If
      ' An inserted item whose value equals the current SelectedValue becomes the selected item.
      ' Example: setting SelectedValue = 3 on an empty collection leaves SelectedItem Nothing; a
      ' later Add("Three", 3) selects that item, and UpdateSelectedValue then finds 3 already
      ' stored and raises no second value event.
      Me.WhenAfterInsertItem.Subscribe(
        Sub(x)
          ' _SelectedValue starts as the default of T, so for Integer it starts at 0, and an
          ' inserted item with value 0 is selected without any explicit selection.
          If Object.Equals(x.Value, Me.SelectedValue) Then
            Me.SelectedItem = x
          End If
        End Sub
      )
    End Sub

#Region " public event SelectedItemUpdated() "
    Public Delegate Sub SelectedItemUpdatedEventHandler(sender As Object, e As SelectionUpdatedEventArgs(Of OptionItem(Of T)))
    Public Event SelectedItemUpdated As SelectedItemUpdatedEventHandler

    ''' <summary>
    ''' Wraps the event as an observable that emits only the newly selected item; the handler is
    ''' attached per subscription and removed when that subscription is disposed.
    ''' </summary>
    Public Function WhenSelectedItemUpdated() As IObservable(Of OptionItem(Of T))
      Return Observable _
        .FromEventPattern(Of SelectedItemUpdatedEventHandler, SelectionUpdatedEventArgs(Of OptionItem(Of T)))(
          Sub(h) AddHandler SelectedItemUpdated, h,
          Sub(h) RemoveHandler SelectedItemUpdated, h) _
      .Select(Function(x) x.EventArgs.NewValue)
    End Function
#End Region

#Region " public event SelectedValueUpdated() "
    Public Delegate Sub SelectedValueUpdatedEventHandler(sender As Object, e As SelectionUpdatedEventArgs(Of T))
    Public Event SelectedValueUpdated As SelectedValueUpdatedEventHandler

    Public Function WhenSelectedValueUpdated() As IObservable(Of T)
      Return Observable _
        .FromEventPattern(Of SelectedValueUpdatedEventHandler, SelectionUpdatedEventArgs(Of T))(
          Sub(h) AddHandler SelectedValueUpdated, h,
          Sub(h) RemoveHandler SelectedValueUpdated, h) _
        .Select(Function(x) x.EventArgs.NewValue)
    End Function
#End Region


#Region " public property SelectedItem() "
    Private _SelectedItem As OptionItem(Of T)
    Public Property SelectedItem As OptionItem(Of T)
      Get
        Return _SelectedItem
      End Get
      Set(ByVal value As OptionItem(Of T))
        ' The callback receives the old and new item and starts the chain that raises
        ' SelectedItemUpdated and then brings SelectedValue in line.
        Me.SetValue(_SelectedItem, value,
          Sub(oldValue, newValue)
            ' Raise the changed event passing the newly selected value and
            ' the previously selected value to the event listeners.
            Me.OnSelectedItemUpdated(oldValue, newValue)
          End Sub, "SelectedItem", False)
      End Set
    End Property

    Private Sub OnSelectedItemUpdated(ByVal oldValue As OptionItem(Of T), ByVal newValue As OptionItem(Of T))
      Dim e As New SelectionUpdatedEventArgs(Of OptionItem(Of T))(oldValue, newValue)
      RaiseEvent SelectedItemUpdated(Me, e)
      ' Runs after the item event, so SelectedItemUpdated handlers still see the previous
      ' SelectedValue.
      Me.UpdateSelectedValue()
    End Sub

    ''' <summary>
    ''' Updates the selected value to match the current state of the selected item.
    ''' </summary>
    Private Sub UpdateSelectedValue()
      ' Update the selected value to match the value of the currently selected item.
      Dim value As T = If(_SelectedItem Is Nothing, CType(Nothing, T), _SelectedItem.Value)
      ' Writes the backing field rather than the SelectedValue property so UpdateSelectedItem is
      ' not re-entered; a Nothing item maps to the default of T.
      If Not Object.Equals(value, _SelectedValue) Then
        Dim oldValue As T = _SelectedValue
        _SelectedValue = value
        Me.RaisePropertyChanged("SelectedValue")
        Dim e As New SelectionUpdatedEventArgs(Of T)(oldValue, value)
        RaiseEvent SelectedValueUpdated(Me, e)
      End If
    End Sub
#End Region

#Region " public property SelectedValue() "
    Private _SelectedValue As T
    Public Property SelectedValue As T
      Get
        Return _SelectedValue
      End Get
      Set(value As T)
        ' The _SelectedItem Is Nothing test lets the same value be set again to retry the item
        ' lookup while nothing is selected; the event then carries equal old and new values.
        If Not Object.Equals(_SelectedValue, value) OrElse _SelectedItem Is Nothing Then
          Dim oldValue As T = _SelectedValue
          _SelectedValue = value
          Me.RaisePropertyChanged("SelectedValue")
          ' Raise the changed event passing the newly selected value and
          ' the previously selected value to the event listeners.
          Me.OnSelectedValueUpdated(oldValue, value)
        End If
      End Set
    End Property

    Private Sub OnSelectedValueUpdated(ByVal oldValue As T, ByVal newValue As T)
      Dim e As New SelectionUpdatedEventArgs(Of T)(oldValue, newValue)
      RaiseEvent SelectedValueUpdated(Me, e)
      ' Runs after SelectedValueUpdated, so its handlers still see the previous SelectedItem.
      Me.UpdateSelectedItem()
    End Sub

    ''' <summary>
    ''' Updates the selected item to match the current state of the selected value.
    ''' </summary>
    Private Sub UpdateSelectedItem()
      ' Update the selected item to match the currently selected value.
      Dim item As OptionItem(Of T) = (From x In Me.Items
                                      Where Object.Equals(x.Value, _SelectedValue)
                                      ).FirstOrDefault()
      ' Compared by reference. With duplicate values the first matching item wins, and a value
      ' with no matching item clears the selection to Nothing.
      If Not item Is _SelectedItem Then
        Dim oldValue As OptionItem(Of T) = _SelectedItem
        _SelectedItem = item
        Me.RaisePropertyChanged("SelectedItem")
        Dim e As New SelectionUpdatedEventArgs(Of OptionItem(Of T))(oldValue, item)
        RaiseEvent SelectedItemUpdated(Me, e)
      End If
    End Sub
#End Region

    ''' <summary>
    ''' Exposes the selection as a Boolean per value through a default indexer, so a binding can
    ''' read or set IsSelected(value).
    ''' </summary>
    Public Readonly Property IsSelected As New OptionCollectionIsSelectedProperty(Me)
    Public Class OptionCollectionIsSelectedProperty
      Inherits NotificationObject

      Sub New(ByVal source As OptionCollection(Of T))
        _Source = source
      End Sub

      Private ReadOnly _Source As OptionCollection(Of T)

      Default Public Property IsSelected(item As T) As Boolean
        Get
          Return Object.Equals(_Source.SelectedValue, item)
        End Get
        Set(value As Boolean)
          ' Only True acts, so setting False never clears the selection; a value becomes
          ' unselected only because SelectedValue moves. Example: with SelectedValue 2,
          ' IsSelected(5) = True sets SelectedValue to 5, and IsSelected(2) then reads False.
          If value AndAlso (Not Object.Equals(_Source.SelectedValue, item) OrElse _Source.SelectedItem Is Nothing) Then
            _Source.SelectedValue = item
            ' Item[] refreshes every indexer binding on this object, since any index may have
            ' changed. It is raised only from this setter, not when the selection changes through
            ' the collection's own properties.
            Me.RaisePropertyChanged("Item[]")
          End If
        End Set
      End Property
    End Class

    Private _Text As String
    Public Property Text As String
      Get
        Return _Text
      End Get
      Set(value As String)
        ' HasText is derived from Text, so its notification is raised only when SetValue reports
        ' that Text changed.
        If Me.SetValue(_Text, value, Nothing, "Text", False) Then
          Me.RaisePropertyChanged(Function() Me.HasText)
        End If
      End Set
    End Property
    Public ReadOnly Property HasText As Boolean
      Get
        Return Not String.IsNullOrEmpty(Me.Text)
      End Get
    End Property

    ''' <summary>
    ''' Wraps the pair in a new OptionItem. Existing values are not checked, so duplicates are
    ''' allowed.
    ''' </summary>
    Public Overloads Sub Add(ByVal display As String, ByVal value As T, Optional ByVal description As String = Nothing)
      MyBase.Add(New OptionItem(Of T)(display, value, description))
    End Sub

    Public Function HasValue(value As T) As Boolean
      Return Me.Any(Function(x) Object.Equals(value, x.Value))
    End Function

    ''' <summary>
    ''' Returns the first item with an equal value, or Nothing when none matches.
    ''' </summary>
    Public Function GetOption(value As T) As OptionItem(Of T)
      Return Me.Where(Function(x) Object.Equals(value, x.Value)).FirstOrDefault()
    End Function
    ''' <summary>
    ''' Returns Nothing when no item has the value; for a duplicate value the first item's text is
    ''' used.
    ''' </summary>
    Public Function GetDisplay(value As T) As String
      Return Me.Where(Function(x) Object.Equals(value, x.Value)).Select(Function(x) x.Display).FirstOrDefault()
    End Function

    ' Ensure the SelectedItem value will be changed to something in the collection.
    Public Sub EnsureSelectedItem()
      ' Does the collection have a selected option.
      If Not (From x In Me Select itemValue = x.Value Where Object.Equals(itemValue, Me.SelectedValue)).Any() Then
        ' The selected value is not part of the set, so reset to a the first
        ' item incase the collection has not yet been initialized.
        Me.SelectedItem = Me.FirstOrDefault()
      End If
    End Sub
  End Class

  ''' <summary>
  ''' Holds only a factory. The private constructor prevents instances, and Create lets T be
  ''' inferred from the value argument.
  ''' </summary>
  Public NotInheritable Class OptionItem
    Private Sub New()
    End Sub

    Public Shared Function Create(Of T)(ByVal display As String, ByVal value As T, Optional ByVal description As String = Nothing) As OptionItem(Of T)
      Return New OptionItem(Of T)(display, value, description)
    End Function
  End Class

  ''' <summary>
  ''' One selectable entry with display text, a value, an optional description and an enabled flag,
  ''' each raising change notification through SetValue.
  ''' </summary>
  Public Class OptionItem(Of T)
    Inherits NotificationObject

    ''' <summary>
    ''' Leaves every property at its default except IsEnabled, which starts True.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal display As String, ByVal value As T, Optional ByVal description As String = Nothing)
      _Display = display
      _Value = value
      _Description = description
    End Sub

    Private _Value As T
    Public Property Value As T
      Get
        Return _Value
      End Get
      Set(value As T)
        Me.SetValue(_Value, value, Nothing, "Value", False)
      End Set
    End Property

    Private _Display As String
    Public Property Display As String
      Get
        Return _Display
      End Get
      Set(value As String)
        Me.SetValue(_Display, value, Nothing, "Display", False)
      End Set
    End Property

    Private _Description As String
    Public Property Description As String
      Get
        Return _Description
      End Get
      Set(value As String)
        Me.SetValue(_Description, value, Nothing, "Description", False)
      End Set
    End Property

    Private _IsEnabled As Boolean = True
    Public Property IsEnabled As Boolean
      Get
        Return _IsEnabled
      End Get
      Set(value As Boolean)
        Me.SetValue(_IsEnabled, value, Nothing, "IsEnabled", False)
      End Set
    End Property

    ''' <summary>
    ''' Shows the display text wherever the item is converted to a string.
    ''' </summary>
    Public Overrides Function ToString() As String
      Return Me.Display
    End Function
  End Class


  Public Module OptionCollectionExtension
    ''' <summary>
    ''' Builds the collection without loadAll, so only the supplied items are present and nothing is
    ''' selected.
    ''' </summary>
    Public Function ToOptionCollection(Of TSource)(ByVal source As IEnumerable(Of OptionItem(Of TSource))) As OptionCollection(Of TSource)
      If source Is Nothing Then
        Throw New ArgumentNullException("source")
      End If
      Dim result As New OptionCollection(Of TSource)()
      result.AddRange(source)
      Return result
    End Function

    ''' <summary>
    ''' All three ToOptions overloads check source, valueSelector and displaySelector in that order
    ''' before reading any element, and they invoke the selectors once per element in source order.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToOptions(Of TSource)(ByVal source As IEnumerable(Of TSource), displaySelector As Func(Of TSource, String), valueSelector As Func(Of TSource, String), Optional descriptonSelector As Func(Of TSource, String) = Nothing) As StringOptionCollection
      If source Is Nothing Then
        Throw New ArgumentNullException("source")
      End If
      If valueSelector Is Nothing Then
        Throw New ArgumentNullException("valueSelector")
      End If
      If displaySelector Is Nothing Then
        Throw New ArgumentNullException("displaySelector")
      End If

      Dim options As New StringOptionCollection()
      For Each item As TSource In source
        ' Without a description selector, each description is Nothing.
        options.Add(New StringOptionItem(displaySelector.Invoke(item), valueSelector.Invoke(item), If(Not descriptonSelector Is Nothing, descriptonSelector.Invoke(item), Nothing)))
      Next

      Return options
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToOptions(Of TSource)(ByVal source As IEnumerable(Of TSource), displaySelector As Func(Of TSource, String), valueSelector As Func(Of TSource, Long)) As LongOptionCollection
      If source Is Nothing Then
        Throw New ArgumentNullException("source")
      End If
      If valueSelector Is Nothing Then
        Throw New ArgumentNullException("valueSelector")
      End If
      If displaySelector Is Nothing Then
        Throw New ArgumentNullException("displaySelector")
      End If

      Dim options As New LongOptionCollection()
      For Each item As TSource In source
        ' This overload takes no description selector, so every description is Nothing.
        options.Add(New LongOptionItem(displaySelector.Invoke(item), valueSelector.Invoke(item), Nothing))
      Next

      Return options
    End Function
    <System.Runtime.CompilerServices.Extension()>
    Public Function ToOptions(Of TSource, TValue)(ByVal source As IEnumerable(Of TSource), displaySelector As Func(Of TSource, String), valueSelector As Func(Of TSource, TValue)) As OptionCollection(Of TValue)
      If source Is Nothing Then
        Throw New ArgumentNullException("source")
      End If
      If valueSelector Is Nothing Then
        Throw New ArgumentNullException("valueSelector")
      End If
      If displaySelector Is Nothing Then
        Throw New ArgumentNullException("displaySelector")
      End If

      Dim options As New OptionCollection(Of TValue)()
      For Each item As TSource In source
        ' Goes through OptionCollection.Add, so each value is wrapped in a new OptionItem(Of
        ' TValue) with no description.
        options.Add(displaySelector.Invoke(item), valueSelector.Invoke(item))
      Next

      Return options
    End Function

  End Module

  ''' <summary>
  ''' Carries the previous and the new selection for both selection events; both values are fixed at
  ''' construction.
  ''' </summary>
  Public Class SelectionUpdatedEventArgs(Of T)
    Inherits EventArgs

    Public Sub New(ByVal oldValue As T, ByVal newValue As T)
      _OldValue = oldValue
      _NewValue = newValue
    End Sub

    Private _OldValue As T
    Public ReadOnly Property OldValue As T
      Get
        Return _OldValue
      End Get
    End Property

    Private _NewValue As T
    Public ReadOnly Property NewValue As T
      Get
        Return _NewValue
      End Get
    End Property
  End Class

End Namespace
