namespace ixdeMex.Framework.WPF.Views
{
    public partial class PaginationView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public PaginationView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
