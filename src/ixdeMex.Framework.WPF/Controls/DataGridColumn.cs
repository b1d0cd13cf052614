using System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// A custom base <see cref="System.Windows.Controls.DataGridColumn"/>.
    /// </summary>
    /// <remarks></remarks>
    public abstract class DataGridColumn : System.Windows.Controls.DataGridColumn
    {
        //==================================== CONSTRUCTORS


        protected DataGridColumn() : base()
        {
        }
    }
}
