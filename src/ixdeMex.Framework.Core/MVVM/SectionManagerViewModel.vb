' Keeps an ordered, observable list of sections for a parent IPage and exposes it only through a
' read-only wrapper, so every change goes through InsertSection or RemoveSection. Inserting
' attaches a section to the page. IHasParentPage sections get their Parent set, and the rules of
' IValidate sections are copied into the parent's validator when the parent is also IValidate.
' Removing undoes those steps in reverse order. Sections still in the list are disposed along with
' the view model.
Imports DynamicData
Imports DynamicData.Binding
Imports System.Collections.ObjectModel
Imports System.Reactive
Imports System.Reactive.Disposables
Imports System.Runtime.CompilerServices
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
Public Class SectionManagerViewModel(Of T)
    Inherits SectionManagerViewModel
    Implements ISectionManagerViewModel(Of T)

    Private ReadOnly _SectionsInternal As New DynamicData.Binding.ObservableCollectionExtended(Of T)
    Private _Parent As IPage
    ''' <summary>
    ''' The wrapper reads _SectionsInternal directly, so callers see inserts and removals as they
    ''' happen but cannot change the list.
    ''' </summary>
    Private _Sections As New ReadOnlyObservableCollection(Of T)(_SectionsInternal)
    Private _SelectedSection As T

    Sub New(parent As IPage, Optional sections As IEnumerable(Of T) = Nothing)
        If (parent Is Nothing) Then Throw New ArgumentNullException("parent")
        _Parent = parent
        ' _Parent must be set before AddSections, because each insert assigns section parents and
        ' merges rules from Parent.
        If (sections IsNot Nothing) Then Me.AddSections(sections)
        ' Runs at disposal and disposes the IDisposable sections in the list at that moment.
        ' Sections removed earlier are not disposed here.
        Disposable.Create(Sub() _SectionsInternal.OfType(Of IDisposable).ToList.ForEach(Sub(x) x.Dispose)).DisposeWith(Me)
    End Sub

    Public ReadOnly Property Parent As IPage Implements ISectionManagerViewModel(Of T).Parent
        Get
            Return _Parent
        End Get
    End Property

    Public ReadOnly Property Sections As ReadOnlyObservableCollection(Of T) Implements ISectionManagerViewModel(Of T).Sections
        Get
            Return _Sections
        End Get
    End Property

    Public Property SelectedSection As T Implements ISectionManagerViewModel(Of T).SelectedSection
        Get
            Return _SelectedSection
        End Get
        Set(value As T)
            Me.SetValue(_SelectedSection, value, Nothing, "SelectedSection", False)
        End Set
    End Property

    Public Sub InsertSection(index As Integer, section As T) Implements ISectionManagerViewModel(Of T).InsertSection
        ' Setup runs before the insert, so observers of the collection already see the section
        ' attached to the page and its rules merged.
        AddParentPage(section)
        AddValidationRules(section)
        _SectionsInternal.Insert(index, section)
    End Sub

    Public Sub RemoveSection(section As T) Implements ISectionManagerViewModel(Of T).RemoveSection
        ' The section is taken out of the list first, then its rules and parent link are removed,
        ' reversing InsertSection.
        _SectionsInternal.Remove(section)
        RemoveValidationRules(section)
        RemoveParentPage(section)
    End Sub

    Private Sub AddParentPage(item As T)
        If TypeOf (item) Is IHasParentPage Then DirectCast(item, IHasParentPage).Parent = Parent
    End Sub

    Private Sub RemoveParentPage(item As T)
        If TypeOf (item) Is IHasParentPage Then DirectCast(item, IHasParentPage).Parent = Nothing
    End Sub

    Private Sub AddValidationRules(item As T)
        If TypeOf (item) Is IValidate Then
            If TypeOf (Parent) Is IValidate Then
                Dim SectionVM As IValidate = item
                Dim ParentVM As IValidate = Parent
                ' Rules are copied once, at insert time. Rules added to the section afterwards
                ' never reach the parent's validator and are not removed from it either.
                For Each Rule In SectionVM.Validator.Rules
                    ParentVM.Validator.Rules.Add(Rule)
                Next
            End If
        End If
    End Sub

    Private Sub RemoveValidationRules(item As T)
        If TypeOf (item) Is IValidate Then
            If TypeOf (Parent) Is IValidate Then
                Dim SectionVM As IValidate = item
                Dim ParentVM As IValidate = Parent
                For Each Rule In SectionVM.Validator.Rules
                    ParentVM.Validator.Rules.Remove(Rule)
                Next
            End If
        End If
    End Sub
End Class

Public MustInherit Class SectionManagerViewModel
    Inherits DisposableViewModel
End Class
End Namespace
