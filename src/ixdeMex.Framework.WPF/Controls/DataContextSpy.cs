/*
 * Makes a Freezable pick up a data context through an empty binding set in its constructor, since
 * a binding with no source or path resolves to the inherited data context. A coerce callback then
 * swaps a collection for the current item of its default view while synchronization is on.
 */
using System.Windows;
using System.Windows.Data;
namespace ixdeMex.Framework.WPF.Controls
{
  public class DataContextSpy : Freezable
  {

    #region "Constructors"

    public DataContextSpy()
    {
      BindingOperations.SetBinding(this, DataContextProperty, new Binding());
      // A plain field rather than a dependency property, so changing it later does not re-run the
      // coercion.
      IsSynchronizedWithCurrentItem = true;
    }

    #endregion

    #region "Properties"

    private bool m_IsSynchronizedWithCurrentItem = false;

    public bool IsSynchronizedWithCurrentItem 
    { 
      get {
        return m_IsSynchronizedWithCurrentItem;
      }
      set {
        m_IsSynchronizedWithCurrentItem = value;
      } 
    }

    public static readonly DependencyProperty DataContextProperty = FrameworkElement.DataContextProperty.AddOwner(typeof(DataContextSpy), new PropertyMetadata(null, null, new CoerceValueCallback(OnCoerceDataContext)));

    public object DataContext
    {
      get
      {
        return GetValue(DataContextProperty);
      }
      set
      {
        SetValue(DataContextProperty, value);
      }
    }

    /// <summary>
    /// For example, a bound list whose view is positioned on its second item coerces to that item;
    /// a non-collection value has no default view and passes through unchanged.
    /// </summary>
    private static object OnCoerceDataContext(DependencyObject depObj, object value)
    {

      if ((depObj as DataContextSpy) == null)
        return value;
      if ((depObj as DataContextSpy).IsSynchronizedWithCurrentItem) {
        var vu = System.Windows.Data.CollectionViewSource.GetDefaultView(value);
        if ((vu != null)) {
          return vu.CurrentItem;
        }
      }
      return value;
    }

    /// <summary>
    /// Freezable needs this to clone; the clone re-runs the constructor and so gets its own empty
    /// binding.
    /// </summary>
    protected override Freezable CreateInstanceCore()
    {
      return new DataContextSpy();
    }


    #endregion

  }

}
