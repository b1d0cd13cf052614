/*
 * A WPF content control that holds three sizes as dependency properties (spinner width, spinner
 * height, content indent), so its template or styles can bind to and set them. A static
 * constructor makes WPF look up the default style keyed by this type.
 */
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;
namespace ixdeMex.Framework.WPF.Controls
{

/// <summary>
/// Indicates progress via a spinner
/// </summary>


public class ProgressIndicator : ContentControl
{
    /// <summary>
    /// Unset values fall back to these defaults: 22 for spinner width and height, 10 for the
    /// indent.
    /// </summary>
    public static readonly DependencyProperty SpinnerWidthProperty = DependencyProperty.Register("SpinnerWidth", typeof(double), typeof(ProgressIndicator), new FrameworkPropertyMetadata(22d));
    public static readonly DependencyProperty SpinnerHeightProperty = DependencyProperty.Register("SpinnerHeight", typeof(double), typeof(ProgressIndicator), new FrameworkPropertyMetadata(22d));
    public static readonly DependencyProperty ContentIndentWidthProperty = DependencyProperty.Register("ContentIndentWidth", typeof(double), typeof(ProgressIndicator), new FrameworkPropertyMetadata(10d));


    public ProgressIndicator()
    {
    }

    static ProgressIndicator()
    {
        // Without this override, the control would take ContentControl's default style instead of
        // one keyed to ProgressIndicator.
        DefaultStyleKeyProperty.OverrideMetadata(typeof(ProgressIndicator), new FrameworkPropertyMetadata(typeof(ProgressIndicator)));
    }

    public double SpinnerWidth
    {
        get
        {
            return Conversions.ToDouble(GetValue(SpinnerWidthProperty));
        }
        set
        {
            // SetValue stores the value in the dependency property system rather than in a field.
            SetValue(SpinnerWidthProperty, value);
        }
    }

    public double SpinnerHeight
    {
        get
        {
            return Conversions.ToDouble(GetValue(SpinnerHeightProperty));
        }
        set
        {
            SetValue(SpinnerHeightProperty, value);
        }
    }

    public double ContentIndentWidth
    {
        get
        {
            return Conversions.ToDouble(GetValue(ContentIndentWidthProperty));
        }
        set
        {
            SetValue(ContentIndentWidthProperty, value);
        }
    }
}
}
