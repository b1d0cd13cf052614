using System.Collections.Specialized;
using System.Windows;
using System.Windows.Controls;
using ixdeMex.Framework.Core.Charting;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls;

/// <summary>
/// Displays a horizontal or vertical list of series.
/// </summary>
public class LegendView : Control
{
    #region Required Parts.

    /// <summary>An ItemsControl named PART_Presenter is required.</summary>
    public const string PART_Presenter = "PART_Presenter";

    /// <summary>
    /// Presenter found in the current template. It is null when the template has no ItemsControl
    /// named PART_Presenter, and HasItems then stays false.
    /// </summary>
    private ItemsControl _Presenter;
    #endregion Required Parts.

    /// <summary>Initializes a new instance of the LegendView class.</summary>
    public LegendView()
    {
    }

    #region Chart.

    /// <summary>Identifies the Chart dependency property.</summary>
    public static readonly DependencyProperty ChartProperty = DependencyProperty.Register(nameof(Chart), typeof(IChart), typeof(LegendView), new FrameworkPropertyMetadata(default(IChart), OnChartChanged));

    /// <summary>Gets and sets the Chart.</summary>
    public IChart Chart
    {
        get => (IChart)GetValue(ChartProperty);
        set => SetValue(ChartProperty, value);
    }

    /// <summary>
    /// The static callbacks only cast and forward. Derived classes react to a change by overriding
    /// the protected virtual method, not by registering new metadata.
    /// </summary>
    private static void OnChartChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        source.OnChartChanged((IChart)e.OldValue, (IChart)e.NewValue);
    }

    /// <summary>Occurs when the Chart changes.</summary>
    protected virtual void OnChartChanged(IChart oldValue, IChart newValue)
    {
    }
    #endregion Chart.

    #region SeriesTemplate.

    /// <summary>Identifies the SeriesTemplate dependency property.</summary>
    public static readonly DependencyProperty SeriesTemplateProperty = DependencyProperty.Register(nameof(SeriesTemplate), typeof(DataTemplate), typeof(LegendView), new FrameworkPropertyMetadata(default(DataTemplate), OnSeriesTemplateChanged));

    /// <summary>Gets and sets the SeriesTemplate.</summary>
    public DataTemplate SeriesTemplate
    {
        get => (DataTemplate)GetValue(SeriesTemplateProperty);
        set => SetValue(SeriesTemplateProperty, value);
    }

    private static void OnSeriesTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        source.OnSeriesTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
    }

    /// <summary>Occurs when the SeriesTemplate changes.</summary>
    protected virtual void OnSeriesTemplateChanged(DataTemplate oldValue, DataTemplate newValue)
    {
    }
    #endregion SeriesTemplate.

    #region Mode.

    /// <summary>Identifies the Mode dependency property.</summary>
    public static readonly DependencyProperty ModeProperty = DependencyProperty.Register(nameof(Mode), typeof(LegendMode), typeof(LegendView), new FrameworkPropertyMetadata((object)LegendMode.Vertical));

    /// <summary>Gets and sets the Mode.</summary>
    public LegendMode Mode
    {
        get => (LegendMode)GetValue(ModeProperty);
        set => SetValue(ModeProperty, value);
    }
    #endregion Mode.

    #region Header.

    /// <summary>Identifies the Header dependency property.</summary>
    public static readonly DependencyProperty HeaderProperty = HeaderedContentControl.HeaderProperty.AddOwner(typeof(LegendView), new FrameworkPropertyMetadata(default(object), OnHeaderChanged));

    /// <summary>Gets and sets the Header.</summary>
    public object Header
    {
        get => GetValue(HeaderProperty);
        set => SetValue(HeaderProperty, value);
    }

    private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        // HasHeader is updated before the virtual hook runs, so an override already sees the new
        // flag. Any non-null header counts, including an empty string. Only this callback writes
        // the flag, through the private key.
        source.SetValue(HasHeaderPropertyKey, e.NewValue != null);
        source.OnHeaderChanged(e.OldValue, e.NewValue);
    }

    /// <summary>Occurs when header is changed.</summary>
    /// <param name="oldHeader">Old header.</param>
    /// <param name="newHeader">New Header.</param>
    protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
    {
        // The header joins this control's logical tree so element content gets resources and
        // inherited values through the legend. The old header is released first so it no longer
        // has the legend as logical parent. Overrides must call base or the old header stays
        // attached.
        RemoveLogicalChild(oldHeader);
        AddLogicalChild(newHeader);
    }

    /// <summary>Identifies the HasHeader dependency property key.</summary>
    private static readonly DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasHeader), typeof(bool), typeof(LegendView), new FrameworkPropertyMetadata(false));

    /// <summary>Identifies the HasHeader dependency property.</summary>
    public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

    /// <summary>Gets a value indicating whether Header is set.</summary>
    public bool HasHeader
    {
        // Read-only from outside and false until a header is set.
        get => Conversions.ToBoolean(GetValue(HasHeaderProperty));
        private set => SetValue(HasHeaderPropertyKey, value);
    }
    #endregion Header.

    #region HeaderTemplate.

    /// <summary>Identifies the HeaderTemplate dependency property.</summary>
    public static readonly DependencyProperty HeaderTemplateProperty = HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(LegendView), new FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));

    /// <summary>Gets and sets the HeaderTemplate.</summary>
    public DataTemplate HeaderTemplate
    {
        get => (DataTemplate)GetValue(HeaderTemplateProperty);
        set => SetValue(HeaderTemplateProperty, value);
    }

    private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        source.OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
    }

    /// <summary>Occurs when the HeaderTemplate changes.</summary>
    protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
    {
    }
    #endregion HeaderTemplate.

    #region HeaderTemplateSelector.

    /// <summary>Identifies the HeaderTemplateSelector dependency property.</summary>
    public static readonly DependencyProperty HeaderTemplateSelectorProperty = HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(LegendView), new FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));

    /// <summary>Gets and sets the HeaderTemplateSelector.</summary>
    public DataTemplateSelector HeaderTemplateSelector
    {
        get => (DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty);
        set => SetValue(HeaderTemplateSelectorProperty, value);
    }

    private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        source.OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
    }

    /// <summary>Occurs when the HeaderTemplateSelector changes.</summary>
    protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
    {
    }
    #endregion HeaderTemplateSelector.

    #region HeaderStringFormat.

    /// <summary>Identifies the HeaderStringFormat dependency property.</summary>
    public static readonly DependencyProperty HeaderStringFormatProperty = HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(LegendView), new FrameworkPropertyMetadata(default(string), OnHeaderStringFormatChanged));

    /// <summary>Gets and sets the HeaderStringFormat.</summary>
    public string HeaderStringFormat
    {
        // Conversions.ToString converts whatever object the property holds, so the typed getter
        // does not rely on a direct cast.
        get => Conversions.ToString(GetValue(HeaderStringFormatProperty));
        set => SetValue(HeaderStringFormatProperty, value);
    }

    private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        source.OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
    }

    /// <summary>Occurs when the HeaderStringFormat changes.</summary>
    protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
    {
    }
    #endregion HeaderStringFormat.

    #region Footer.

    /// <summary>Identifies the Footer dependency property.</summary>
    public static readonly DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(LegendView), new FrameworkPropertyMetadata(default(object), OnFooterChanged));

    /// <summary>Gets and sets the Footer.</summary>
    public object Footer
    {
        get => GetValue(FooterProperty);
        set => SetValue(FooterProperty, value);
    }

    private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        // Same rules as for the header: the flag is set before the hook, and any non-null footer
        // counts.
        source.SetValue(HasFooterPropertyKey, e.NewValue != null);
        source.OnFooterChanged(e.OldValue, e.NewValue);
    }

    /// <summary>Occurs when footer is changed.</summary>
    /// <param name="oldFooter">Old footer.</param>
    /// <param name="newFooter">New Footer.</param>
    protected virtual void OnFooterChanged(object oldFooter, object newFooter)
    {
        // Same logical-tree handover as for the header. Overrides must call base to keep it.
        RemoveLogicalChild(oldFooter);
        AddLogicalChild(newFooter);
    }

    /// <summary>Identifies the HasFooter dependency property key.</summary>
    private static readonly DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasFooter), typeof(bool), typeof(LegendView), new FrameworkPropertyMetadata(false));

    /// <summary>Identifies the HasFooter dependency property.</summary>
    public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

    /// <summary>Gets a value indicating whether Footer is set.</summary>
    public bool HasFooter
    {
        get => Conversions.ToBoolean(GetValue(HasFooterProperty));
        private set => SetValue(HasFooterPropertyKey, value);
    }
    #endregion Footer.

    #region FooterTemplate.

    /// <summary>Identifies the FooterTemplate dependency property.</summary>
    public static readonly DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(LegendView), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));

    /// <summary>Gets and sets the FooterTemplate.</summary>
    public DataTemplate FooterTemplate
    {
        get => (DataTemplate)GetValue(FooterTemplateProperty);
        set => SetValue(FooterTemplateProperty, value);
    }

    private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        source.OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
    }

    /// <summary>Occurs when the FooterTemplate changes.</summary>
    protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
    {
    }
    #endregion FooterTemplate.

    #region FooterTemplateSelector.

    /// <summary>Identifies the FooterTemplateSelector dependency property.</summary>
    public static readonly DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(LegendView), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));

    /// <summary>Gets and sets the FooterTemplateSelector.</summary>
    public DataTemplateSelector FooterTemplateSelector
    {
        get => (DataTemplateSelector)GetValue(FooterTemplateSelectorProperty);
        set => SetValue(FooterTemplateSelectorProperty, value);
    }

    private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        source.OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
    }

    /// <summary>Occurs when the FooterTemplateSelector changes.</summary>
    protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
    {
    }
    #endregion FooterTemplateSelector.

    #region FooterStringFormat.

    /// <summary>Identifies the FooterStringFormat dependency property.</summary>
    public static readonly DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(LegendView), new FrameworkPropertyMetadata(default(string), OnFooterStringFormatChanged));

    /// <summary>Gets and sets the FooterStringFormat.</summary>
    public string FooterStringFormat
    {
        get => Conversions.ToString(GetValue(FooterStringFormatProperty));
        set => SetValue(FooterStringFormatProperty, value);
    }

    private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var source = (LegendView)d;
        source.OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
    }

    /// <summary>Occurs when the FooterStringFormat changes.</summary>
    protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
    {
    }
    #endregion FooterStringFormat.

    #region NoItemsLabel.

    /// <summary>Identifies the NoItemsLabel dependency property.</summary>
    public static readonly DependencyProperty NoItemsLabelProperty = DependencyProperty.Register(nameof(NoItemsLabel), typeof(string), typeof(LegendView), new FrameworkPropertyMetadata(null));

    /// <summary>Gets and sets the NoItemsLabel.</summary>
    public string NoItemsLabel
    {
        // There is no change callback, and nothing in this class reads the label. The template
        // decides when to show it, for example from HasItems.
        get => Conversions.ToString(GetValue(NoItemsLabelProperty));
        set => SetValue(NoItemsLabelProperty, value);
    }
    #endregion NoItemsLabel.

    #region HasItems.

    /// <summary>Identifies the HasItems dependency property key.</summary>
    private static readonly DependencyPropertyKey HasItemsPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasItems), typeof(bool), typeof(LegendView), new FrameworkPropertyMetadata(false));

    /// <summary>Identifies the HasItems dependency property.</summary>
    public static readonly DependencyProperty HasItemsProperty = HasItemsPropertyKey.DependencyProperty;

    /// <summary>Gets a value indicating whether there are any items.</summary>
    public bool HasItems
    {
        // True only while a presenter was found and holds at least one item. It is recomputed when
        // the template is applied and on every change to the presenter's Items.
        get => Conversions.ToBoolean(GetValue(HasItemsProperty));
        private set => SetValue(HasItemsPropertyKey, value);
    }
    #endregion HasItems.

    #region IsLoading.

    /// <summary>Identifies the IsLoading dependency property.</summary>
    public static readonly DependencyProperty IsLoadingProperty = DependencyProperty.Register(nameof(IsLoading), typeof(bool), typeof(LegendView), new FrameworkPropertyMetadata(false));

    /// <summary>Gets and sets the IsLoading.</summary>
    public bool IsLoading
    {
        // A plain flag with no callback. This class never sets it, so callers drive it.
        get => Conversions.ToBoolean(GetValue(IsLoadingProperty));
        set => SetValue(IsLoadingProperty, value);
    }
    #endregion IsLoading.

    static LegendView()
    {
        // Override the metadata so that Style is inherited from this type and
        // not Control (if we don't do this, no implicit style can target this type).

        DefaultStyleKeyProperty.OverrideMetadata(typeof(LegendView), new FrameworkPropertyMetadata(typeof(LegendView)));
    }

    /// <summary>Applies the control style to the instance.</summary>
    public override void OnApplyTemplate()
    {
        // Base runs first so the template's visual tree exists before the part is looked up.
        base.OnApplyTemplate();

        // Unhook from the old presenter.
        if (_Presenter is not null)
        {
            ((INotifyCollectionChanged)_Presenter.Items).CollectionChanged -= OnItemsChanged;
        }

        // The as cast yields null for a missing part or one that is not an ItemsControl, so a
        // template without it still applies.
        _Presenter = GetTemplateChild(PART_Presenter) as ItemsControl;
        // Recount for the new presenter right away, since items already in it raise no change
        // event. The handler on the old presenter was removed above, so it can no longer change
        // HasItems.
        UpdateHasItems();

        // Hook into the new presenter.
        if (_Presenter is not null)
        {
            ((INotifyCollectionChanged)_Presenter.Items).CollectionChanged += OnItemsChanged;
        }
    }

    /// <summary>Occurs when items in the panel change.</summary>
    private void OnItemsChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
        // Every action, including Reset, triggers a full recount instead of tracking deltas.
        UpdateHasItems();
    }

    /// <summary>Updates the HasItems read-only dependency property.</summary>
    private void UpdateHasItems()
    {
        // Items also reflects ItemsSource, so bound series count. For example, three series in
        // ItemsSource give Count 3 and HasItems true.
        HasItems = _Presenter is not null && _Presenter.Items.Count > 0;
    }
}
