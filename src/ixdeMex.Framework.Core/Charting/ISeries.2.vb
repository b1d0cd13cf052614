' Declares the members every chart series shares: title and description, data ranges, selection
' state, visibility, drawing order and a Detach call.
Namespace Charting
Partial Public Interface ISeries

    ReadOnly Property Description() As String
    ReadOnly Property Title() As String
    ReadOnly Property XRange() As DataRange
    ReadOnly Property YRange() As DataRange
    ReadOnly Property IsSelected() As Boolean
    Property Visibility() As SeriesVisibility
    Property ZIndex() As Integer

    Sub Detach()

End Interface
End Namespace
