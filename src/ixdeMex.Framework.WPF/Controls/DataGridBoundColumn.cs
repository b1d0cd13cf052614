using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// A custom <see cref="DataGridBoundColumn"/> that allows a column Binding to be bound to a collection of DataGrids .ItemsSources
    /// </summary>
    /// <remarks></remarks>
    public abstract class DataGridBoundColumn : System.Windows.Controls.DataGridBoundColumn, IDataGridSourceColumn
    {
        //==================================== FIELDS


        private DataGrid _DataGridSourceOwner;


        //==================================== PROPERTIES


        public DataGrid DataGridSourceOwner
        {
            get
            {
                return _DataGridSourceOwner;
            }
            set
            {
                // Compares references, so assigning the same grid again does not call
                // OnDataGridSourceUpdated.
                if ((object)_DataGridSourceOwner != (object)value)
                {
                    var oldValue = _DataGridSourceOwner;
                    // The field is set before the hook runs, so an override reading
                    // DataGridSourceOwner already sees the new grid.
                    _DataGridSourceOwner = value;
                    OnDataGridSourceUpdated(oldValue, value);
                }
            }
        }


        //==================================== PROTECTED METHODS


        protected void ApplyStyle(FrameworkElement el, bool isEditing)
        {
            // If is editing and there was an editing style, apply it
            if (isEditing && EditingElementStyle != null)
            {
                // While editing, only EditingElementStyle is used. Without it, the element keeps
                // whatever style it already has, and ElementStyle is not applied as a fallback.
                el.Style = EditingElementStyle;
                return;
            }
            // Otherwise, if not editing, default style
            if (!isEditing && ElementStyle != null)
            {
                el.Style = ElementStyle;
            }
        }

        protected void ApplyBinding(DependencyObject target, DependencyProperty property)
        {
            if (Binding != null)
            {
                BindingOperations.SetBinding(target, property, Binding);
                return;
            }
            // With no Binding, any binding set earlier on the property is removed rather than left
            // in place.
            BindingOperations.ClearBinding(target, property);
        }


        //==================================== VIRTUAL


        protected virtual void OnDataGridSourceUpdated(DataGrid oldValue, DataGrid value)
        {
        }
    }
}
