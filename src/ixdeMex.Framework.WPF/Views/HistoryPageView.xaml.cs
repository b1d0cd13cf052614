/*
 * Code-behind for the history page view that only loads its XAML.
 */
namespace ixdeMex.Framework.WPF.Views
{
    public partial class HistoryPageView
    {

        public HistoryPageView()
        {
            InitializeComponent();
        }
    }
}
