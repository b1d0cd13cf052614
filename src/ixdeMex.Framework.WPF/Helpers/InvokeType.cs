namespace ixdeMex.Framework.WPF.Helpers
{
    /// <summary>
    /// Whether DispatcherHelper runs an action synchronously (Invoke) or queues it (BeginInvoke).
    /// </summary>
    public enum InvokeType
    {
        Invoke,
        BeginInvoke
    }
}
