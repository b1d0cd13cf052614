' Defines ready-made option collection and item types for String and Long values. It also defines
' an enum option collection that fills itself with one option per enum member, labelled by a
' caller-supplied function.
Imports System.Linq.Expressions
Imports System.Reactive.Concurrency
Imports System.Reflection

Namespace Collections
  Public Class StringOptionCollection
    Inherits OptionCollection(Of String)

    Public Sub New()
      MyBase.New(False, Nothing)
    End Sub

  End Class

  Public Class StringOptionItem
    Inherits OptionItem(Of String)

    Public Sub New()
    End Sub

    Public Sub New(display As String, value As String, Optional description As String = Nothing)
      MyBase.New(display, value, description)
    End Sub

  End Class


  Public Class LongOptionCollection
    Inherits OptionCollection(Of Long)

    Public Sub New()
      MyBase.New(False, Nothing)
    End Sub

  End Class


  Public Class LongOptionItem
    Inherits OptionItem(Of Long)

    Public Sub New()
    End Sub

    Public Sub New(display As String, value As Long, Optional description As String = Nothing)
      MyBase.New(display, value, description)
    End Sub

  End Class

  Public Class EnumOptionCollection(Of T As {Structure, IComparable, IFormattable})
    Inherits OptionCollection(Of T)

    Private _DisplayFactory As Func(Of T, String)

    Public Sub New(displayFactory As Func(Of T, String))
      MyBase.New(False, Nothing)

      If displayFactory Is Nothing Then Throw New ArgumentNullException(NameOf(displayFactory))
      ' The generic constraints also admit non-enum structures such as Integer, so the enum
      ' requirement is checked at run time.
      If Not GetType(T).GetTypeInfo.IsEnum Then Throw New ArgumentException("T must be an enumerated type")

      _DisplayFactory = displayFactory

      LoadEnumValues()

    End Sub

    ''' <summary>
    ''' Items follow the order Enum.GetValues returns, sorted by underlying value. The method is
    ''' public, so calling it again after construction appends a second set of items.
    ''' </summary>
    Public Sub LoadEnumValues()
      Dim enumType = GetType(T)
      Dim list As New List(Of OptionItem(Of T))()

      For Each v As T In System.Enum.GetValues(GetType(T))
        Dim display = _DisplayFactory.Invoke(v)
        Dim value = New OptionItem(Of T)(display, v)
        list.Add(value)
      Next

      ' The options are built into a local list first and added in a single AddRange call.
      AddRange(list)

    End Sub

  End Class

End Namespace
