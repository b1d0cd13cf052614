namespace ixdeMex.Framework.WPF.Interactivity
{
    /// <summary>
    /// What happened to a drop scope: a drag entered it or left it.
    /// </summary>
    public enum DropScopeUpdatedAction
    {
        Enter,
        Leave
    }
}
