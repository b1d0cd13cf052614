/*
 * Chooses when a visibility trigger applies: visible, not visible, or changed.
 */
namespace ixdeMex.Framework.WPF.Interactivity
{
    public enum IsVisibleTriggerMode
    {
        WhenVisible,
        WhenNotVisible,
        WhenChanged
    }
}
