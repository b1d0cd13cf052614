/*
 * Declares six heading levels, Level1 through Level6, in that order.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    public enum HeadingLevel
    {
        Level1,
        Level2,
        Level3,
        Level4,
        Level5,
        Level6
    }
}
