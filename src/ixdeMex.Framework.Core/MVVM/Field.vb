' A bindable field that wraps one value of type T together with its label, description, formatter
' string, enabled flag and visible flag. Every setter passes the backing field and the property's
' name to IBindableObjectExtensions.SetValue, so changes are reported through the
' NotificationObject base. Validation is exposed through INotifyDataErrorInfo, but only from a
' single list of errors that applies to the whole field.
Imports System.ComponentModel

Namespace MVVM
Public Class Field(Of T)
    Inherits NotificationObject
    Implements INotifyDataErrorInfo

    ''' <summary>
    ''' One error list for the whole field rather than one per property; it may be Nothing, and
    ''' HasErrors and GetErrors both handle that case.
    ''' </summary>
    Private _ValueErrors As Generic.List(Of String)
    Private _Label As String
    Private _Value As T
    Private _Description As String
    Private _Formatter As String
    Private _IsEnabled As Boolean
    Private _IsVisible As Boolean

    Public Property Label As String
        Get
            Return _Label
        End Get
        Set(value As String)
            ' The name string passed to SetValue must match the property's name exactly, or bound
            ' views will listen for the wrong name; the same rule applies to every setter below.
            IBindableObjectExtensions.SetValue(Of String)(Me, _Label, value, Nothing, "Label", False)
        End Set
    End Property

    Public Property Value As T
        Get
            Return _Value
        End Get
        Set(value As T)
            IBindableObjectExtensions.SetValue(Of T)(Me, _Value, value, Nothing, "Value", False)
        End Set
    End Property

    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            IBindableObjectExtensions.SetValue(Of String)(Me, _Description, value, Nothing, "Description", False)
        End Set
    End Property

    Public Property Formatter As String
        Get
            Return _Formatter
        End Get
        Set(value As String)
            IBindableObjectExtensions.SetValue(Of String)(Me, _Formatter, value, Nothing, "Formatter", False)
        End Set
    End Property

    Public Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
        Set(value As Boolean)
            IBindableObjectExtensions.SetValue(Of Boolean)(Me, _IsEnabled, value, Nothing, "IsEnabled", False)
        End Set
    End Property

    Public Property IsVisible As Boolean
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            IBindableObjectExtensions.SetValue(Of Boolean)(Me, _IsVisible, value, Nothing, "IsVisible", False)
        End Set
    End Property

    Public Event ErrorsChanged As EventHandler(Of DataErrorsChangedEventArgs) Implements INotifyDataErrorInfo.ErrorsChanged
    Public ReadOnly Property HasErrors As Boolean Implements INotifyDataErrorInfo.HasErrors
        Get
            ' Only a list that exists and holds at least one entry counts as errors, so both
            ' Nothing and an empty list report no errors.
            Return _ValueErrors IsNot Nothing AndAlso _ValueErrors.Count > 0
        End Get
    End Property
    Public Function GetErrors(propertyName As String) As IEnumerable Implements INotifyDataErrorInfo.GetErrors
        ' propertyName is ignored, so every property name, including Nothing or empty, gets the
        ' same list, which may be Nothing.
        Return _ValueErrors
    End Function
End Class
End Namespace
