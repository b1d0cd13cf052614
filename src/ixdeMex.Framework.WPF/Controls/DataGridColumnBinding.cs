/*
 * Holds an optional binding for a DataGrid column and applies it to a target property, clearing
 * any binding there when none is held; a static helper does the same using a bound column's own
 * Binding.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;


namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Wraps Binding and applies itself to .Binding on a <see cref="DataGridBoundColumn"/>
    /// </summary>
    /// <remarks></remarks>
    public class DataGridColumnBinding
    {
        //==================================== FIELDS


        private readonly System.Windows.Controls.DataGridColumn _Parent;
        private BindingBase _Value;


        //==================================== PROPERTIES


        public BindingBase Value
        {
            get
            {
                return _Value;
            }
            set
            {
                _Value = value;
            }
        }


        //==================================== CONSTRUCTORS


        public DataGridColumnBinding(System.Windows.Controls.DataGridColumn parent) : base()
        {
            // A parent is required, so every instance is tied to a column from construction on.
            if (parent is null)
            {
                throw new ArgumentNullException("parent");
            }
            _Parent = parent;
        }


        //==================================== PUBLIC METHODS


        public void ApplyValue(DependencyObject d, DependencyProperty dp)
        {
            // Clearing rather than skipping keeps a binding from an earlier call from staying on
            // the target.
            if (Value == null)
            {
                BindingOperations.ClearBinding(d, dp);
                return;
            }
            BindingOperations.SetBinding(d, dp, Value);
        }

        /// <summary>
        /// Works from the column alone, not from any instance; parent must not be null, since its
        /// Binding is read directly.
        /// </summary>
        public static void ApplyDefaultBinding(System.Windows.Controls.DataGridBoundColumn parent, DependencyObject d, DependencyProperty dp)
        {
            if (parent.Binding == null)
            {
                BindingOperations.ClearBinding(d, dp);
                return;
            }
            BindingOperations.SetBinding(d, dp, parent.Binding);
        }
    }
}
