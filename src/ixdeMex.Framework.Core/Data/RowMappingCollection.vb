' Keeps an ordered, editable list of row mappings for T and supplies string converters from the
' provider given to the constructor. Every list operation is implemented explicitly and forwards
' unchanged to one private List, so callers reach them through IRowMappingCollection or the IList
' and ICollection interfaces rather than the class's own members.
Namespace Data
    Public Class RowMappingCollection(Of T)
        Implements IRowMappingCollection(Of T)

        Public Sub New(typeConverterProvider As IStringTypeConverterProvider)
            If typeConverterProvider Is Nothing Then Throw New ArgumentNullException(NameOf(typeConverterProvider))
            Me._TypeConverterProvider = typeConverterProvider
        End Sub

        Private ReadOnly _TypeConverterProvider As IStringTypeConverterProvider
        ''' <summary>
        ''' Each call asks the provider afresh; no converter is cached in this class.
        ''' </summary>
        Public Function GetConverter(Of TProperty)() As IStringTypeConverter(Of TProperty) Implements IRowMappingCollection(Of T).GetConverter
            Return Me._TypeConverterProvider.GetConverter(Of TProperty)()
        End Function

        ''' <summary>
        ''' Backing store for all list members; insertion order is kept, and duplicates and Nothing
        ''' are accepted as List(Of T) accepts them.
        ''' </summary>
        Private ReadOnly _Items As New List(Of IRowMapping(Of T))
        Protected Property Item(index As Integer) As IRowMapping(Of T) Implements IList(Of IRowMapping(Of T)).Item
            Get
                Return Me._Items(index)
            End Get
            Set(value As IRowMapping(Of T))
                Me._Items(index) = value
            End Set
        End Property

        Private ReadOnly Property Count As Integer Implements ICollection(Of IRowMapping(Of T)).Count
            Get
                Return Me._Items.Count
            End Get
        End Property

        ''' <summary>
        ''' Always False, so callers holding the interface may add, insert, remove and clear
        ''' mappings.
        ''' </summary>
        Private ReadOnly Property IsReadOnly As Boolean Implements ICollection(Of IRowMapping(Of T)).IsReadOnly
            Get
                Return False
            End Get
        End Property

        Private Sub Insert(index As Integer, mapping As IRowMapping(Of T)) Implements IList(Of IRowMapping(Of T)).Insert
            Me._Items.Insert(index, mapping)
        End Sub

        Private Sub RemoveAt(index As Integer) Implements IList(Of IRowMapping(Of T)).RemoveAt
            Me._Items.RemoveAt(index)
        End Sub

        Private Sub Add(mapping As IRowMapping(Of T)) Implements ICollection(Of IRowMapping(Of T)).Add
            Me._Items.Add(mapping)
        End Sub

        Private Sub Clear() Implements ICollection(Of IRowMapping(Of T)).Clear
            Me._Items.Clear()
        End Sub

        Private Sub CopyTo(array() As IRowMapping(Of T), arrayIndex As Integer) Implements ICollection(Of IRowMapping(Of T)).CopyTo
            Me._Items.CopyTo(array, arrayIndex)
        End Sub

        Private Function IndexOf(mapping As IRowMapping(Of T)) As Integer Implements IList(Of IRowMapping(Of T)).IndexOf
            Return Me._Items.IndexOf(mapping)
        End Function

        Private Function Contains(mapping As IRowMapping(Of T)) As Boolean Implements ICollection(Of IRowMapping(Of T)).Contains
            Return Me._Items.Contains(mapping)
        End Function

        Private Function Remove(mapping As IRowMapping(Of T)) As Boolean Implements ICollection(Of IRowMapping(Of T)).Remove
            Return Me._Items.Remove(mapping)
        End Function

        Private Function GetEnumerator() As IEnumerator(Of IRowMapping(Of T)) Implements IEnumerable(Of IRowMapping(Of T)).GetEnumerator
            Return Me._Items.GetEnumerator()
        End Function

        Private Function IEnumerable_GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Me._Items.GetEnumerator()
        End Function
    End Class
End Namespace
