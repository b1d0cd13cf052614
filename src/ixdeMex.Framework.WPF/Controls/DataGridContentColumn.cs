/*
 * Provides a DataGrid column whose cells, in both display and editing mode, are ContentPresenters
 * with Content bound to the column's Binding, so the bound value's own templates decide how it
 * looks.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls
{
	public class DataGridContentColumn : DataGridBoundColumn
	{

		#region Constructors
		public DataGridContentColumn()
		{
		}
		#endregion

		#region Element Generation
		protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
		{
			return CreateContentPresenter();
		}
		protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
		{
			return CreateContentPresenter();
		}
		private ContentPresenter CreateContentPresenter()
		{
			var contentPresenter = new ContentPresenter();
			// With no Binding set, a path-less Binding is used, which binds Content to the cell's
			// DataContext, the row item itself.
			var binding = Binding ?? new Binding();
			BindingOperations.SetBinding(contentPresenter, ContentPresenter.ContentProperty, binding);
			return contentPresenter;
		}
		#endregion
	}
}
