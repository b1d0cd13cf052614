namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// Handler type of DragDropAction.DropScopeUpdatedEvent.
    /// </summary>
    public delegate void DropScopeUpdatedRoutedEventHandler(object sender, DropScopeUpdatedRoutedEventArgs e);
}
