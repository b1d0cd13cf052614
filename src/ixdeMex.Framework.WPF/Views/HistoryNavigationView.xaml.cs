namespace ixdeMex.Framework.WPF.Views
{
    public partial class HistoryNavigationView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public HistoryNavigationView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
