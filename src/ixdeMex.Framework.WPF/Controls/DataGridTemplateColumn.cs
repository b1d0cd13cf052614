/*
 * Template column that can bind the content of each generated cell presenter to a column-level
 * binding. Display and editing elements both come from the base template column and then pass
 * through UpdateDataContextBinding. When DataContextBinding is set and the element is a
 * ContentPresenter, that method binds the presenter's Content to it and applies the column's
 * alignment values.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Controls.Primitives;

namespace ixdeMex.Framework.WPF.Controls
{
    public class DataGridTemplateColumn : System.Windows.Controls.DataGridTemplateColumn, IDataGridSourceColumn
    {

        #region "Members"

        private DataGrid _DataGridSourceOwner; // As DataGrid
        private BindingBase _DataContextBinding;
        #endregion

        public DataGridTemplateColumn() : base()
        {
        }

        public DataGrid DataGridSourceOwner
        {
            get
            {
                return _DataGridSourceOwner;
            }

            set
            {
                _DataGridSourceOwner = value;
            }
        }

        public BindingBase DataContextBinding
        {
            get
            {
                return _DataContextBinding;
            }

            set
            {
                // Reassigning the same instance raises no notification; only a different instance
                // triggers the column's change notification.
                if (!ReferenceEquals(_DataContextBinding, value))
                {
                    _DataContextBinding = value;
                    NotifyPropertyChanged("DataContextBinding");
                }
            }
        }

        /// <summary>
        /// The defaults are Left and Center. These values reach a cell only when DataContextBinding
        /// is set, because UpdateDataContextBinding applies them together with it.
        /// </summary>
        public static readonly DependencyProperty HorizontalAlignmentProperty = DependencyProperty.Register("HorizontalAlignment", typeof(HorizontalAlignment), typeof(DataGridTemplateColumn), new FrameworkPropertyMetadata(HorizontalAlignment.Left));
        public HorizontalAlignment HorizontalAlignment
        {
            get
            {
                return (HorizontalAlignment)GetValue(HorizontalAlignmentProperty);
            }
            set
            {
                SetValue(HorizontalAlignmentProperty, value);
            }
        }

        public static readonly DependencyProperty VerticalAlignmentProperty = DependencyProperty.Register("VerticalAlignment", typeof(VerticalAlignment), typeof(DataGridTemplateColumn), new FrameworkPropertyMetadata(VerticalAlignment.Center));
        public VerticalAlignment VerticalAlignment
        {
            get
            {
                return (VerticalAlignment)GetValue(VerticalAlignmentProperty);
            }
            set
            {
                SetValue(VerticalAlignmentProperty, value);
            }
        }

        protected override System.Windows.FrameworkElement GenerateElement(System.Windows.Controls.DataGridCell cell, object dataItem)
        {
            var e = base.GenerateElement(cell, dataItem);
            UpdateDataContextBinding(e, cell, dataItem);
            return e;
        }

        protected override System.Windows.FrameworkElement GenerateEditingElement(System.Windows.Controls.DataGridCell cell, object dataItem)
        {
            var e =  base.GenerateEditingElement(cell, dataItem);
            UpdateDataContextBinding(e, cell, dataItem);
            return e;
        }

        /// <summary>
        /// The "as" cast lets a null or non-presenter element pass through untouched. Because the
        /// binding targets the presenter's Content, the template inside receives the binding's
        /// value in place of the row item. For example, a binding with path Address makes the
        /// template's own bindings resolve against the row's Address value.
        /// </summary>
        private void UpdateDataContextBinding(FrameworkElement element, System.Windows.Controls.DataGridCell cell, object dataItem)
        {
            if ((DataContextBinding != null))
            {
                var presenter = element as ContentPresenter;
                if (presenter != null)
                {
                    BindingOperations.SetBinding(presenter, ContentPresenter.ContentProperty, DataContextBinding);
                    presenter.HorizontalAlignment = HorizontalAlignment;
                    presenter.VerticalAlignment = VerticalAlignment;
                }
            }
        }

    }
}
