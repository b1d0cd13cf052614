Imports System
Imports System.ComponentModel

Namespace MVVM

    ''' <summary>
    ''' represents a view model able of managing sections
    ''' </summary>
    Public Interface ISectionManagerViewModel(Of T)
        Inherits INotifyPropertyChanged

        ''' <summary>
        ''' inserts a given section
        ''' </summary>
        ''' <param name="index"></param>
        ''' <param name="section"></param>
        Sub InsertSection(index As Integer, section As T)

        ''' <summary>
        ''' removes an existing section
        ''' </summary>
        ''' <param name="section"></param>
        Sub RemoveSection(section As T)

        ReadOnly Property Parent As IPage

        ReadOnly Property Sections As System.Collections.ObjectModel.ReadOnlyObservableCollection(Of T)

        Property SelectedSection As T

    End Interface

End Namespace
