/*
 * Exposes one fixed group name as a static read-only string; the private constructor blocks
 * creating instances from outside.
 */
namespace ixdeMex.Framework.WPF.Controls
{

    public sealed class BackgroundDispatcherGroups
    {
        private static string _ProgressIndicatorGroup = "ProgressIndicatorGroup";

        public static string ProgressIndicatorGroup
        {
            get
            {
                return _ProgressIndicatorGroup;
            }
        }

        private BackgroundDispatcherGroups()
        {
        }
    }
}
