Imports ixdeMex.Framework.Core.MVVM


Namespace Charting


''' <summary>
''' Legend entry with a heading and an optional sub heading and description, each reporting changes
''' through SetValue.
''' </summary>
Public Class Legend
    Inherits Core.MVVM.NotificationObject
    Implements ILegend

    ''' <summary>Initializes this instance of Legend.</summary>
    ''' <param name="heading">The heading for the legend.</param>
    ''' <param name="subHeading">The optional sub heading for the legend.</param>
    ''' <param name="description">The optional description for the legend.</param>
    Public Sub New(heading As String, Optional subHeading As String = Nothing, Optional description As String = Nothing)
        ' Fields are assigned directly, so constructing a legend raises no change notifications.
        ' Only later changes through the setters do. None of the values is checked, so the heading
        ' may be Nothing.
        Me._Heading = heading
        Me._SubHeading = subHeading
        Me._Description = description
    End Sub


    ''' <summary>The heading for the legend.</summary>
    Public Property Heading As String Implements ILegend.Heading
        Set(value As String)
            ' Routed through SetValue so heading changes reach bindings, unlike the constructor's
            ' direct assignment.
            Me.SetValue(Of String)(_Heading, value, Nothing, NameOf(Heading), False)
        End Set
        Get
            Return Me._Heading
        End Get
    End Property
    Private _Heading As String


    ''' <summary>The sub heading for the legend.</summary>
    Public Property SubHeading As String Implements ILegend.SubHeading
        Set(value As String)
            Me.SetValue(Of String)(_SubHeading, value, Nothing, NameOf(SubHeading), False)
        End Set
        Get
            Return Me._SubHeading
        End Get
    End Property
    Private _SubHeading As String

    ''' <summary>The description of the item to be displayed in the legend.</summary>
    Public Property Description As String Implements ILegend.Description
        Set(value As String)
            Me.SetValue(Of String)(_Description, value, Nothing, NameOf(Description), False)
        End Set
        Get
            Return Me._Description
        End Get
    End Property
    Private _Description As String

End Class

End Namespace
