' Supplies section view models that sit inside a parent page and are told when a page is attached.
' SectionViewModel stores the parent through SetValue and pushes each newly set page that is not
' Nothing into a subject exposed as WhenParentAttached. The generic subclass re-exposes both
' Parent and that stream typed as TParent. ValidatableSectionViewModel adds data-error reporting
' by forwarding the INotifyDataErrorInfo members to a lazily created ErrorManager.
Imports System.ComponentModel
Imports System.Reactive.Linq
Imports ixdeMex.Framework.Core.Validation

Namespace MVVM
''' <summary>
''' Should be used to implement the view part of a parent view model
''' For example, section of a page
''' </summary>
Public Interface ISection
End Interface

Public Interface ISection(Of Out TParent As IPage)
    Inherits ISection
    Inherits IBindableObject

    ReadOnly Property Parent As TParent
End Interface

Public Class ValidatableSectionViewModel
    Inherits SectionViewModel
    Implements IValidatable
    Implements IValidate

    Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged
    Public Function GetErrors(propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
        Return ErrorManager.GetErrors(propertyName)
    End Function
    Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
        Get
            Return ErrorManager.HasErrors
        End Get
    End Property

    ''' <summary>
    ''' Created on first access, so GetErrors and HasErrors also create it; the callback turns each
    ''' property name the manager reports into an ErrorsChanged event raised from this instance.
    ''' </summary>
    Public ReadOnly Property ErrorManager As IErrorManager Implements IValidate.ErrorManager
        Get
            If _errorManager Is Nothing Then
                _errorManager = New ErrorManager(
                    Sub(x) RaiseEvent ErrorsChanged(Me, New DataErrorsChangedEventArgs(x))
                )
            End If
            Return _errorManager
        End Get
    End Property

    Public ReadOnly Property Validator As IValidator Implements IValidate.Validator
        Get
            If _validator Is Nothing Then
                _validator = New Validator
            End If
            Return _validator
        End Get
    End Property

    Private _ErrorManager As IErrorManager
    Private _Validator As IValidator
End Class

Public MustInherit Class SectionViewModel
    Inherits ViewModel
    Implements ISection

    ''' <summary>
    ''' A plain subject keeps no history, so a subscriber to WhenParentAttached misses any page
    ''' attached before it subscribed.
    ''' </summary>
    Private ReadOnly _ParentAttachedSubject As New Global.System.Reactive.Subjects.Subject(Of IPage)

    ''' <summary>
    ''' Fires with each page set as Parent (not with Nothing).
    ''' </summary>
    Protected ReadOnly Property WhenParentAttached As IObservable(Of IPage)
        Get
            Return _ParentAttachedSubject.AsObservable()
        End Get
    End Property

    Private _Parent As IPage
    Public Property Parent As IPage
        Get
            Return _Parent
        End Get
        Set(value As IPage)
            ' Only a real change emits, so setting the same page twice emits once, and clearing
            ' the parent to Nothing emits nothing.
            If Me.SetValue(_Parent, value) AndAlso value IsNot Nothing Then _ParentAttachedSubject.OnNext(value)
        End Set
    End Property

End Class

Public MustInherit Class SectionViewModel(Of TParent As IPage)
    Inherits SectionViewModel
    Implements ISection(Of TParent)

    Protected ReadOnly Property WhenParentAttached As IObservable(Of TParent)
        Get
            ' Cast raises an error inside the stream if a page of another type was attached
            ' through the base Parent.
            Return MyBase.WhenParentAttached.Cast(Of TParent)
        End Get
    End Property

    Public Overloads Property Parent As TParent Implements ISection(Of TParent).Parent
        Get
            ' DirectCast passes Nothing through but throws InvalidCastException if the base Parent
            ' holds a page that is not a TParent.
            Return DirectCast(MyBase.Parent, TParent)
        End Get
        Set(value As TParent)
            MyBase.Parent = value
        End Set
    End Property
End Class

End Namespace
