''' <summary>
''' Base for events that report an action taken on an item of type TItem. The protected
''' parameterless constructor leaves both properties at their defaults so deserializers can fill
''' them afterwards. The other constructor sets both values at once. Only Action is exposed through
''' IItemUpdatedEvent; Item is available only through the generic type.
''' </summary>
Public MustInherit Class ItemUpdatedEvent(Of TItem)
    Implements IItemUpdatedEvent


    ' ******************************************************************************************************************************************************
    ' ** CONSTRUCTORS
    ' ******************************************************************************************************************************************************
#Region "CONSTRUCTOR"
    Protected Sub New()
        'Required for deserialization
    End Sub
    Protected Sub New(action As ItemUpdatedAction, item As TItem)
        Me.Action = action
        Me.Item = item
    End Sub
#End Region


    ' ******************************************************************************************************************************************************
    ' ** IITEMCREATEDEVENT
    ' ******************************************************************************************************************************************************
#Region "IITEMCREATEDEVENT"
    Public Property Action As ItemUpdatedAction Implements IItemUpdatedEvent.Action
    Public Property Item As TItem
#End Region


End Class
