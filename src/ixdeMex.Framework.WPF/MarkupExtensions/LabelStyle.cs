namespace ixdeMex.Framework.WPF.MarkupExtensions
{
    /// <summary>
    /// The letter case a label markup extension gives its text.
    /// </summary>
    public enum LabelStyle
    {
        Default,
        Uppercase,
        Lowercase
    }
}
