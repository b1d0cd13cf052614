/*
 * Treats Alt+Down and Alt+Up, both read from SystemKey, and F4 as keys that toggle popup state.
 */
using System.Windows.Input;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    internal class KeyboardHelper
    {
        internal static bool IsKeyModifyingPopupState(KeyEventArgs e)
        {
            return ((Keyboard.Modifiers & ModifierKeys.Alt) == ModifierKeys.Alt && (e.SystemKey == Key.Down || e.SystemKey == Key.Up)) || (e.Key == Key.F4);
        }
    }
}
