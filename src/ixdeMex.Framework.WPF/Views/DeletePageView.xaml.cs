namespace ixdeMex.Framework.WPF.Views
{
    public partial class DeletePageView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public DeletePageView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
