using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Handler type of the RequestClose routed event that CloseAction registers and Button shares.
    /// </summary>
    public delegate void RequestCloseRoutedEventHandler(object sender, RoutedEventArgs e);
}
