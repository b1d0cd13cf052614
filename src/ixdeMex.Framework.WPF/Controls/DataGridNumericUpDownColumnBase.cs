/*
 * Builds DataGrid columns that edit a non-null numeric value type with a CommonNumericUpDown<T>.
 * Display cells come from the text column, whose binding gets the column's format string whenever
 * the binding changes. Edit cells come from the derived class's GetEditingElement, and
 * SyncProperties then copies the column's settings onto the control before its style is set.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Controls
{
  public abstract class DataGridNumericUpDownColumnBase<T> : DataGridTextColumn where T :struct, IFormattable, IComparable<T>
  {

    protected DataGridNumericUpDownColumnBase()
    {
    }

    public string Watermark { get; set; }

    public bool? ShowButtonSpinner { get; set; }

    public T? Maximum { get; set; }

    public T? Minimum { get; set; }

    private MultiBinding _MultiBinding;

    /// <summary>
    /// Runs each time the Binding property is assigned, so a new binding also gets the format
    /// string.
    /// </summary>
    protected override void OnBindingChanged(BindingBase oldBinding, BindingBase newBinding)
    {
      base.OnBindingChanged(oldBinding, newBinding);
      this.UpdateFormatString();
    }

    protected void UpdateFormatString()
    {
      this._MultiBinding = null;

      if ((this.Binding != null) && (this.FormatString != null))
        this.Binding.StringFormat = this.FormatString;

    }

    protected override FrameworkElement GenerateElement(DataGridCell cell, object dataItem)
    {
      FrameworkElement element = base.GenerateElement(cell, dataItem);

      if (this._MultiBinding != null)
        element.SetBinding(TextBlock.TextProperty, this._MultiBinding);

      return element;
    }


    public abstract CommonNumericUpDown<T> GetEditingElement();

    protected override FrameworkElement GenerateEditingElement(DataGridCell cell, object dataItem)
    {

      // Each edit gets the element that GetEditingElement returns, and SyncProperties configures
      // it for this column.
      CommonNumericUpDown<T> element = this.GetEditingElement();

      SyncProperties(element);

      // Values from SyncProperties are local values, so they outrank any setters in this style.
      if (this.EditingElementStyle != null)
        element.Style = this.EditingElementStyle;

      return element;
    }

    /// <summary>
    /// The returned value is the pre-edit value that DataGrid keeps to restore on cancel; null
    /// comes back when the element is not a CommonNumericUpDown&lt;T&gt;.
    /// </summary>
    protected override object PrepareCellForEdit(FrameworkElement editingElement, RoutedEventArgs editingEventArgs)
    {
      CommonNumericUpDown<T> element = editingElement as CommonNumericUpDown<T>;
      if (element == null)
        return null;

      element.Focus();

      return element.Value;
    }


    protected virtual void SyncProperties(CommonNumericUpDown<T> c)
    {
      // Without a format string only a binding on the format is cleared; a local value stays.
      if (this.FormatString != null)
        c.FormatString = this.FormatString;
      else
        BindingOperations.ClearBinding(c, NumericUpDown<T?>.FormatStringProperty);

      // The editor shares the column's binding, so committed edits write to the same source
      // property the display cell reads.
      if (this.Binding != null)
        c.SetBinding(CommonNumericUpDown<T>.ValueProperty, this.Binding);
      else
        BindingOperations.ClearBinding(c, CommonNumericUpDown<T>.ValueProperty);

      if (this.ShowButtonSpinner != null)
        c.ShowButtonSpinner = this.ShowButtonSpinner.Value;

      // A null Maximum or Minimum leaves the control's own limit in place.
      if (this.Maximum != null)
        c.Maximum = (T?)this.Maximum;

      if (this.Minimum != null)
        c.Minimum = (T?)this.Minimum;

      // A null or empty watermark likewise keeps the control's own value.
      if (!(string.IsNullOrEmpty(this.Watermark)))
        c.Watermark = this.Watermark;
    }

  }

}
