namespace ixdeMex.Framework.WPF.Views
{
    public partial class ItemActionPageView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public ItemActionPageView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
