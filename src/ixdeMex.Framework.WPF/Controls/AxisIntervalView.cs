/*
 * Exposes an axis, an edit flag, a number and its text form as dependency properties of a lookless
 * WPF control, so a template can bind to them. No property callbacks tie Value, FormattedValue and
 * Axis together, so formatting or checks must live in bindings or the template.
 */
using ixdeMex.Framework.Core.Charting;
using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    public class AxisIntervalView : Control
    {
        /// <summary>
        /// Defaults to null with no change callback, so the template must handle a missing axis.
        /// </summary>
        public static readonly DependencyProperty AxisProperty = DependencyProperty.Register("Axis", typeof(IAxis), typeof(AxisIntervalView), new FrameworkPropertyMetadata(null));
        public IAxis Axis
        {
            get { return (IAxis)GetValue(AxisProperty); }
            set { SetValue(AxisProperty, value); }
        }
        public static readonly DependencyProperty IsEditableProperty = DependencyProperty.Register("IsEditable", typeof(bool), typeof(AxisIntervalView), new FrameworkPropertyMetadata(false));
        public bool IsEditable
        {
            get { return (bool)GetValue(IsEditableProperty); }
            set { SetValue(IsEditableProperty, value); }
        }
        public static readonly DependencyProperty ValueProperty = DependencyProperty.Register("Value", typeof(double), typeof(AxisIntervalView), new FrameworkPropertyMetadata((double)0));
        public double Value
        {
            get { return (double)GetValue(ValueProperty); }
            set { SetValue(ValueProperty, value); }
        }
        public static readonly DependencyProperty FormattedValueProperty = DependencyProperty.Register("FormattedValue", typeof(string), typeof(AxisIntervalView), new FrameworkPropertyMetadata(null));
        public string FormattedValue
        {
            get { return (string)GetValue(FormattedValueProperty); }
            set { SetValue(FormattedValueProperty, value); }
        }
        static AxisIntervalView()
        {
            // Makes WPF look up this control's style by its own type in theme resources instead of
            // using the plain Control style, which has no template.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(AxisIntervalView), new FrameworkPropertyMetadata(typeof(AxisIntervalView)));
        }
    }
}
