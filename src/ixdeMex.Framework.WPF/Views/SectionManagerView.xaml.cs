namespace ixdeMex.Framework.WPF.Views
{
    public partial class SectionManagerView
    {
        /// <summary>
        /// Loads this view's markup; without it the view stays empty.
        /// </summary>
        public SectionManagerView()
        {
            // This call is required by the designer.
            InitializeComponent();
        }
    }
}
