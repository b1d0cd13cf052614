' A selection list: a range list of T that raises both collection and property change
' notifications, with extra members for a one-item selection and a check for several items.
Imports System.Collections.Specialized
Imports System.ComponentModel

Namespace Collections

    ''' <summary>
    ''' represents a single- and multiple-object selection list
    ''' </summary>
    Public Interface ISelectedItems(Of T)
        Inherits IRangeList(Of T),
                 INotifyCollectionChanged,
                 INotifyPropertyChanged

        Property [Single] As T

        ReadOnly Property HasSingle As Boolean

        ReadOnly Property HasMultiple As Boolean

    End Interface

End Namespace
