/*
 * Exposes four shared NavigationContext values named Section, Dialog, FolderItem and Back. The
 * private constructor means the class is used only through these static properties.
 */
using ixdeMex.Framework.Core.Navigation;

namespace ixdeMex.Launcher.ViewModels
{
    public sealed class NavigationType
    {
        private NavigationType()
        {
        }

        public static NavigationContext Section { get; private set; } = new NavigationContext("Section");

        public static NavigationContext Dialog { get; private set; } = new NavigationContext("Dialog");

        public static NavigationContext FolderItem { get; private set; } = new NavigationContext("FolderItem");

        public static NavigationContext Back { get; private set; } = new NavigationContext("Back");
    }
}
