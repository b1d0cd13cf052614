/*
 * Shares one boxed object per boolean value: Box returns the existing TrueBox or FalseBox object
 * rather than boxing on every call.
 */
namespace ixdeMex.Framework.WPF
{
    internal sealed class BooleanBoxes
    {
        internal static object TrueBox = true;
        internal static object FalseBox = false;

        private BooleanBoxes()
        {
        }

        internal static object Box(bool value)
        {
            if(!value)
            {
                return FalseBox;
            }

            return TrueBox;
        }
    }
}
