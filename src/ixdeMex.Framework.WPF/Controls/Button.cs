using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;
using ixdeMex.Framework.WPF.Interactivity;

namespace ixdeMex.Framework.WPF.Controls
{
/// <summary>
///     Stellt einen eigenen Button mit Icons dar.
/// </summary>
public class Button : System.Windows.Controls.Button
{
    #region Constructors

    /// <summary>
    /// Registrations happen here rather than in field initialisers; the default-style override is
    /// last, after all properties exist.
    /// </summary>
    static Button()
    {
        // Shares the routed event owned by CloseAction, so handlers listening for that event on an
        // ancestor also receive it from this button.
        RequestCloseEvent = CloseAction.RequestCloseEvent.AddOwner(typeof(Button));
        IconFillProperty = DependencyProperty.Register("IconFill", typeof(Brush), typeof(Button), new PropertyMetadata(null));
        IconDataProperty = DependencyProperty.Register("IconData", typeof(Geometry), typeof(Button));
        // NaN means no size is set, which WPF layout treats as automatic; width and height can be
        // set separately.
        IconHeightProperty = DependencyProperty.Register("IconHeight", typeof(double), typeof(Button), new PropertyMetadata(double.NaN));
        IconWidthProperty = DependencyProperty.Register("IconWidth", typeof(double), typeof(Button), new PropertyMetadata(double.NaN));
        IconPaddingProperty = DependencyProperty.Register("IconPadding", typeof(Thickness), typeof(Button), new PropertyMetadata(new Thickness()));
        // Off by default, so a click only asks a surrounding drop-down to close when this is set.
        CloseDropDownProperty = DependencyProperty.Register("CloseDropDown", typeof(bool), typeof(Button), new PropertyMetadata(false));
        IsBusyProperty = DependencyProperty.Register("IsBusy", typeof(bool), typeof(Button), new FrameworkPropertyMetadata(false));
        HighlightBrushProperty = DependencyProperty.Register("HighlightBrush", typeof(Brush), typeof(Button), new PropertyMetadata(null));
        SelectedBrushProperty = DependencyProperty.Register("SelectedBrush", typeof(Brush), typeof(Button), new PropertyMetadata(null));
        // Reuses Border's CornerRadius as an added owner, so a template can bind a Border's
        // CornerRadius directly to it.
        CornerRadiusProperty = Border.CornerRadiusProperty.AddOwner(typeof(Button));
        System.Windows.FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(Button), new FrameworkPropertyMetadata(typeof(Button)));
    }
    #endregion

    #region Fields

    public static readonly RoutedEvent RequestCloseEvent;
    public static readonly DependencyProperty IconFillProperty;
    public static readonly DependencyProperty IconDataProperty;
    public static readonly DependencyProperty IconHeightProperty;
    public static readonly DependencyProperty IconWidthProperty;
    public static readonly DependencyProperty IconPaddingProperty;
    public static readonly DependencyProperty CloseDropDownProperty;
    /// <summary>
    /// Unlike the other fields this one is not readonly, so it can be reassigned after
    /// registration.
    /// </summary>
    public static DependencyProperty IsBusyProperty;
    public static readonly DependencyProperty HighlightBrushProperty;
    public static readonly DependencyProperty SelectedBrushProperty;
    /// <summary>
    /// Assigned only by the static constructor.
    /// </summary>
    public static readonly DependencyProperty CornerRadiusProperty;

    #endregion

    #region Events

    /// <summary>
    ///  Erzeugt wird wenn dieser Button ein Close Event verarbeiten soll.
    /// </summary>
    public event RequestCloseRoutedEventHandler RequestClose
    {
        add
        {
            AddHandler(RequestCloseEvent, value);
        }
        remove
        {
            RemoveHandler(RequestCloseEvent, value);
        }
    }

    private void raise_RequestClose(object sender, RoutedEventArgs e)
    {
        RaiseEvent(e);
    }
    #endregion

    #region Properties

    /// <summary>
    ///     Ruft die Füllung des Icons ab oder legt diese fest.
    /// </summary>
    public Brush IconFill
    {
        get
        {
            return (Brush)GetValue(IconFillProperty);
        }
        set
        {
            SetValue(IconFillProperty, value);
        }
    }

    /// <summary>
    ///     Ruft die Geometry ab die das Icon stellt oder legt diese fest.
    /// </summary>
    public Geometry IconData
    {
        get
        {
            return (Geometry)GetValue(IconDataProperty);
        }
        set
        {
            SetValue(IconDataProperty, value);
        }
    }

    /// <summary>
    ///     Ruft die Höhe des Icons ab oder legt diese fest.
    /// </summary>
    public double IconHeight
    {
        get
        {
            return Conversions.ToDouble(GetValue(IconHeightProperty));
        }
        set
        {
            SetValue(IconHeightProperty, value);
        }
    }

    /// <summary>
    ///     Ruft die Breite des Icons ab oder legt diese fest.
    /// </summary>
    public double IconWidth
    {
        get
        {
            return Conversions.ToDouble(GetValue(IconWidthProperty));
        }
        set
        {
            SetValue(IconWidthProperty, value);
        }
    }

    /// <summary>
    ///     Ruft das Icon Padding ab oder legt dieses fest.
    /// </summary>
    public Thickness IconPadding
    {
        get
        {
            return (Thickness)GetValue(IconPaddingProperty);
        }
        set
        {
            SetValue(IconPaddingProperty, value);
        }
    }

    /// <summary>
    ///     Ruft ab ob dieser Button den Dropdown Pfad schließen soll oder legt dieses fest. 
    /// </summary>
    public bool CloseDropDown
    {
        get
        {
            return Conversions.ToBoolean(GetValue(CloseDropDownProperty));
        }
        set
        {
            SetValue(CloseDropDownProperty, value);
        }
    }

    /// <summary>
    ///     Ruft ab ob dieser Button ausgelastet ist oder legt dieses fest.
    /// </summary>
    public bool IsBusy
    {
        get
        {
            return Conversions.ToBoolean(GetValue(IsBusyProperty));
        }
        set
        {
            SetValue(IsBusyProperty, value);
        }
    }

    /// <summary>
    ///     gets or sets the color, that will be used for the Highlighting of this button.
    /// </summary>
    public Brush HighlightBrush
    {
        get
        {
            return (Brush)GetValue(HighlightBrushProperty);
        }
        set
        {
            SetValue(HighlightBrushProperty, value);
        }
    }

    /// <summary>
    ///     gets or sets the brush that will be used when the Button is Selected
    /// </summary>
    public Brush SelectedBrush
    {
        get
        {
            return (Brush)GetValue(SelectedBrushProperty);
        }
        set
        {
            SetValue(SelectedBrushProperty, value);
        }
    }

    public CornerRadius CornerRadius
    {
        get
        {
            return (CornerRadius)GetValue(CornerRadiusProperty);
        }
        set
        {
            SetValue(CornerRadiusProperty, value);
        }
    }

    #endregion

    #region Methods
    /// <summary>
    /// The base click runs first, so Click handlers and the command run before the close request
    /// goes out.
    /// </summary>
    protected override void OnClick()
    {
        base.OnClick();
        if (CloseDropDown)
            RaiseRequestCloseEvent();
    }

    /// <summary>
    /// Virtual so subclasses can replace or add to how the close request is raised.
    /// </summary>
    protected virtual void RaiseRequestCloseEvent()
    {
        // No source is given here; RaiseEvent sets this button as source, and ancestors such as a
        // drop-down can handle the bubbling request.
        RoutedEventArgs args = new RoutedEventArgs(RequestCloseEvent);
        RaiseEvent(args);
    }

    #endregion
}
}
