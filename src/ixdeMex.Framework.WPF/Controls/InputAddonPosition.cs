namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Where an input control shows its add-on content, relative to the input.
    /// </summary>
    public enum InputAddonPosition
    {
        After
    }
}
