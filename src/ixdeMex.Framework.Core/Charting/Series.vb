Imports ixdeMex.Framework.Core.Data
Imports ixdeMex.Framework.Core.MVVM


Namespace Charting


''' <summary>The base implementation of a series.</summary>
Public MustInherit Class Series
    Inherits NotificationObject
    Implements ISeries


    ''' <summary>A descriptive title for the series.</summary>
    Public Property Title As String Implements ISeries.Title
        Get
            Return _Title
        End Get
        Set(value As String)
            ' Routed through SetValue so changes reach bindings. The same applies to Legend, Color
            ' and IsVisible.
            Me.SetValue(_Title, value, Nothing, NameOf(Title), False)
        End Set
    End Property
    Private _Title As String


    ''' <summary>The value by which to reference the series in notifications and in the legend.</summary>
    Public Property Legend As Object Implements ISeries.Legend
        Get
            Return _Legend
        End Get
        Set(value As Object)
            Me.SetValue(_Legend, value, Nothing, NameOf(Legend), False)
        End Set
    End Property
    Private _Legend As Object

    ''' <summary>The HTML representation of a color with which to display the series.</summary>
    Public Property Color As String Implements ISeries.Color
        Get
            Return _Color
        End Get
        Set(value As String)
            ' Stored as an unparsed string, and its format is not checked.
            Me.SetValue(_Color, value, Nothing, NameOf(Color), False)
        End Set
    End Property
    Private _Color As String

    ''' <summary>Whether or not the series should be included when rendering the chart.</summary>
    Public Property IsVisible As Boolean Implements ISeries.IsVisible
        Get
            Return _IsVisible
        End Get
        Set(value As Boolean)
            Me.SetValue(_IsVisible, value, Nothing, NameOf(IsVisible), False)
        End Set
    End Property
    ''' <summary>
    ''' Visible by default, so a new series is rendered without setting this.
    ''' </summary>
    Private _IsVisible As Boolean = True


    ''' <summary>
    ''' Satisfies INotifier. Changes are reported through SetValue like the other settings.
    ''' </summary>
    Public Property Notification As NotificationMessage Implements INotifier.Notification
        Get
            Return _Notification
        End Get
        Set(value As NotificationMessage)
            Me.SetValue(_Notification, value, Nothing, NameOf(Notification), False)
        End Set
    End Property
    Private _Notification As NotificationMessage

    ''' <summary>
    ''' Gives the series the chart's default axes where it has none; the chart calls this when the
    ''' series is added. Series without axes of their own do nothing.
    ''' </summary>
    Public Overridable Sub ApplyDefaultAxes(axes As IEnumerable(Of IAxis))
    End Sub

End Class

End Namespace
