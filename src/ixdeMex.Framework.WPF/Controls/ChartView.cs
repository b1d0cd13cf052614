/*
 * Hosts an IChart in a templated WPF control: it finds a chart panel and four axis panels in its
 * template, builds one AxisView per chart axis and places each in the panel that matches the axis
 * position. The axis views are rebuilt whenever the template is applied, the Chart property
 * changes or an observable Axes collection raises a change; only additions are applied one by one,
 * and every other change rebuilds them all. The control also owns a selection popup, created in
 * the constructor, whose content is bound to Chart and whose template is SelectionPopupTemplate.
 * The popup's open state and SelectionPopupIsOpen update each other in both directions. Most other
 * dependency properties only store values for the control template. Axis views can only be built
 * once OnApplyTemplate has assigned the chart panel, because AddAxes does nothing while Panel is
 * null.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.ComponentModel;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;
using ixdeMex.Framework.Core.Charting;

namespace ixdeMex.Framework.WPF.Controls;

/// <summary>
/// WPF content control to host an <see cref="IChart"/>
/// </summary>
[TemplatePart(Name = PART_ChartPanel, Type = typeof(ChartPanel))]
[TemplatePart(Name = PART_LeftAxes, Type = typeof(Panel))]
[TemplatePart(Name = PART_TopAxes, Type = typeof(Panel))]
[TemplatePart(Name = PART_RightAxes, Type = typeof(Panel))]
[TemplatePart(Name = PART_BottomAxes, Type = typeof(Panel))]
public class ChartView : Control
{




    #region RoutedCommand

    /// <summary>
    /// Routed command that zooms every axis back to its extents. Any element inside the view can
    /// raise it, and the class binding registered in the static constructor handles it for every
    /// ChartView instance.
    /// </summary>
    public static readonly RoutedCommand ZoomToExtentsCommand = new RoutedCommand("ZoomToExtents", typeof(ChartView));

    #endregion RoutedCommand


    #region ChartPanel


    /// <summary>
    /// Template part name under which OnApplyTemplate looks for the chart panel.
    /// </summary>
    public const string PART_ChartPanel = "PART_ChartPanel";

    /// <summary>
    /// Assigned from the template in OnApplyTemplate. It stays null before the template is applied
    /// or when the part is absent or of another type, so every member that uses it checks for null
    /// first.
    /// </summary>
    private ChartPanel _Panel = null!;

    #endregion ChartPanel


    #region Panels

    /// <summary>
    /// Template part names for the axis panels; AddContainer maps AxisPosition Left, Top, Right and
    /// Bottom onto the panels found under these names.
    /// </summary>
    public const string PART_LeftAxes = "PART_LeftAxes";
    public const string PART_TopAxes = "PART_TopAxes";
    public const string PART_RightAxes = "PART_RightAxes";
    public const string PART_BottomAxes = "PART_BottomAxes";

    /// <summary>
    /// Each of these is null when its part is absent. AxisPanels filters the nulls out, and
    /// AddContainer skips an axis whose panel is null.
    /// </summary>
    private Panel _LeftAxesPanel = null!;
    private Panel _TopAxesPanel = null!;
    private Panel _RightAxesPanel = null!;
    private Panel _BottomAxesPanel = null!;

    /// <summary>
    /// Created once in the constructor and kept for the control's lifetime, independent of template
    /// changes; it is the popup's child and presents the chart with the selection template.
    /// </summary>
    private readonly ContentPresenter _SelectionPopupContent;
    /// <summary>
    /// Created with this view as its owner argument and added as a logical child, so it is part of
    /// the logical tree even though it is not part of the visual template.
    /// </summary>
    private readonly ChartSelectionPopup _SelectionPopup;

    #endregion Panels

    /// <summary>
    /// Overriding DefaultStyleKey makes WPF look up the theme style keyed by ChartView instead of
    /// Control's. A class command binding is shared by all instances, so the lambdas cast the
    /// sender back to the ChartView that received the command.
    /// </summary>
    static ChartView()
    {

        DefaultStyleKeyProperty.OverrideMetadata(typeof(ChartView),
            new FrameworkPropertyMetadata(typeof(ChartView)));

        CommandManager.RegisterClassCommandBinding(typeof(ChartView), new CommandBinding(ZoomToExtentsCommand,
            (s, e) => ((ChartView)s).OnExecutedZoomToExtents(e),
            (s, e) => ((ChartView)s).OnCanExecuteZoomToExtents(e)));
    }






    /// <summary>
    /// Builds the selection popup and its presenter before any template exists. Both bindings use
    /// this view as Source, so they follow Chart and SelectionPopupTemplate whatever the
    /// DataContext is. The Opened and Closed handlers copy the popup's real state back into the
    /// dependency properties.
    /// </summary>
    public ChartView()
    {
        _SelectionPopupContent = new ContentPresenter();

        var selectionPopup = new ChartSelectionPopup(this);
        selectionPopup.Child = _SelectionPopupContent;

        _SelectionPopup = selectionPopup;

        // The presenter's content is the chart itself, so SelectionPopupTemplate is applied with
        // the chart as its data.
        _SelectionPopupContent.SetBinding(ContentPresenter.ContentProperty, new Binding(nameof(Chart)) { Source = this });
        _SelectionPopupContent.SetBinding(ContentPresenter.ContentTemplateProperty, new Binding(nameof(SelectionPopupTemplate)) { Source = this });

        _SelectionPopup.Opened += OnSelectionPopupOpened;
        _SelectionPopup.Closed += OnSelectionPopupClosed;

        // This pairs with the LogicalChildren override, which also yields the popup, so adding it
        // here and enumerating it there stay consistent.
        AddLogicalChild(_SelectionPopup);
    }

    /// <summary>
    /// Internal accessor over the template part; null until OnApplyTemplate finds PART_ChartPanel.
    /// </summary>
    internal ChartPanel Panel => _Panel;
    internal ChartSelectionPopup SelectionPopup => _SelectionPopup;
    /// <summary>
    /// Yields Header, Footer, AxisBottomContent and the popup in that order, skipping whichever are
    /// null. The array is rebuilt on each enumeration, so the result always reflects the current
    /// property values.
    /// </summary>
    protected override System.Collections.IEnumerator LogicalChildren
    {
        get
        {
            foreach (var child in new object[] { Header, Footer, AxisBottomContent, _SelectionPopup })
            {
                if (child is not null)
                    yield return child;
            }
        }
    }

    /// <summary>
    /// Where is evaluated lazily over a fresh array of the current fields and drops absent parts.
    /// For example, a template that defines only PART_LeftAxes and PART_BottomAxes yields exactly
    /// those two panels.
    /// </summary>
    protected IEnumerable<Panel> AxisPanels
    {
        get
        {
            var panels = new Panel[]
            {
                _LeftAxesPanel,
                _TopAxesPanel,
                _RightAxesPanel,
                _BottomAxesPanel
            };

            return panels.Where(x => x != null);
        }
    }

    #region properties

    #region SelectedTool DependencyProperty

    /// <summary>
    /// Two-way by default, so a binding such as SelectedTool="{Binding Tool}" writes back without
    /// Mode=TwoWay. The default is ChartTool.None, and every change is forwarded to the chart
    /// panel.
    /// </summary>
    public static readonly DependencyProperty SelectedToolProperty = DependencyProperty.Register(nameof(SelectedTool),
                                                                                   typeof(ChartTool),
                                                                                   typeof(ChartView),
                                                                                   new FrameworkPropertyMetadata(ChartTool.None, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((ChartView)d).OnSelectedToolChanged((ChartTool)e.OldValue, (ChartTool)e.NewValue)));

    public ChartTool SelectedTool
    {
        get { return (ChartTool)GetValue(SelectedToolProperty); }
        set { SetValue(SelectedToolProperty, value); }
    }

    /// <summary>
    /// If the template has not been applied yet, the panel is null and the change is not forwarded;
    /// OnApplyTemplate does not replay it.
    /// </summary>
    private void OnSelectedToolChanged(ChartTool oldValue, ChartTool newValue)
    {
        _Panel?.SelectedToolUpdated(oldValue, newValue);
    }

    #endregion SelectedTool DependencyProperty

    #region Selection DependencyProperty

    /// <summary>
    /// Two-way by default with a null default value.
    /// </summary>
    public static readonly DependencyProperty SelectionProperty = DependencyProperty.Register(nameof(Selection),
                                                                                  typeof(ChartSelection),
                                                                                  typeof(ChartView),
                                                                                  new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((ChartView)d).OnSelectionChanged((ChartSelection)e.OldValue, (ChartSelection)e.NewValue)));

    public ChartSelection Selection
    {
        get { return (ChartSelection)GetValue(SelectionProperty); }
        set { SetValue(SelectionProperty, value); }
    }

    private void OnSelectionChanged(ChartSelection oldValue, ChartSelection newValue)
    {
    }

    #endregion Selection DependencyProperty

    #region SelectedPoints DependencyProperty

    /// <summary>
    /// Two-way by default. OnSelectionPopupClosed resets it to null, and that reset also goes
    /// through OnSelectedPointsChanged.
    /// </summary>
    public static readonly DependencyProperty SelectedPointsProperty = DependencyProperty.Register(nameof(SelectedPoints),
                                                                      typeof(IEnumerable<SeriesDataPoints>),
                                                                      typeof(ChartView),
                                                                      new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((ChartView)d).OnSelectedPointsChanged((IEnumerable<SeriesDataPoints>)e.OldValue, (IEnumerable<SeriesDataPoints>)e.NewValue)));


    public IEnumerable<SeriesDataPoints> SelectedPoints
    {
        get { return (IEnumerable<SeriesDataPoints>)GetValue(SelectedPointsProperty); }
        set { SetValue(SelectedPointsProperty, value); }
    }
    /// <summary>
    /// New points are pushed to the panel only while its current tool is a ChartSelectionTool, and
    /// a null value is passed on as well. With any other tool, or before the template is applied,
    /// the value is only stored.
    /// </summary>
    private void OnSelectedPointsChanged(IEnumerable<SeriesDataPoints> oldValue, IEnumerable<SeriesDataPoints> newValue)
    {
        if (_Panel is not null && _Panel.CurrentTool is ChartSelectionTool selectionTool)
        {
            selectionTool.SelectViewportFromData(newValue);
        }
    }

    #endregion SelectedPoints

    #region SelectionPopupIsOpen DependencyProperty

    /// <summary>
    /// The callback opens or closes the popup, and the popup's Opened and Closed events set this
    /// property back. The loop ends because a dependency property raises its callback only when the
    /// value actually changes.
    /// </summary>
    public static readonly DependencyProperty SelectionPopupIsOpenProperty = DependencyProperty.Register(nameof(SelectionPopupIsOpen),
                                                                 typeof(bool),
                                                                 typeof(ChartView),
                                                                 new FrameworkPropertyMetadata(false, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((ChartView)d).OnSelectionPopupIsOpenChanged(Conversions.ToBoolean(e.NewValue))));

    public bool SelectionPopupIsOpen
    {
        get { return (bool)GetValue(SelectionPopupIsOpenProperty); }
        set { SetValue(SelectionPopupIsOpenProperty, value); }
    }

    /// <summary>
    /// SelectionPopup is created in the constructor, so it is never null here even before a
    /// template exists.
    /// </summary>
    private void OnSelectionPopupIsOpenChanged(bool value)
    {
        SelectionPopup.IsOpen = value;
    }

    #endregion SelectionPopupIsOpen DependencyProperty

    #region SelectionPopupTemplate DependencyProperty

    /// <summary>
    /// Data template for the popup presenter; the constructor binds ContentTemplate to it, so
    /// changing it restyles an open popup at once.
    /// </summary>
    public static readonly DependencyProperty SelectionPopupTemplateProperty = DependencyProperty.Register(nameof(SelectionPopupTemplate),
                                                                                                    typeof(DataTemplate),
                                                                                                    typeof(ChartView),
                                                                                                    new FrameworkPropertyMetadata(null));

    public DataTemplate SelectionPopupTemplate
    {
        get { return (DataTemplate)GetValue(SelectionPopupTemplateProperty); }
        set { SetValue(SelectionPopupTemplateProperty, value); }
    }

    #endregion SelectionPopupTemplate DependencyProperty

    #region CurrentPoint DependencyProperty

    /// <summary>
    /// Two-way by default, with no change callback; this class only stores the value.
    /// </summary>
    public static readonly DependencyProperty CurrentPointProperty = DependencyProperty.Register(nameof(CurrentPoint),
                                                                             typeof(SeriesDataPoints),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault));


    public SeriesDataPoints CurrentPoint
    {
        get { return (SeriesDataPoints)GetValue(CurrentPointProperty); }
        set { SetValue(CurrentPointProperty, value); }
    }

    #endregion CurrentPoint DependencyProperty

    #region SelectedPlacement DependencyProperty

    /// <summary>
    /// Two-way by default; OnSelectionPopupClosed resets it to null together with SelectedPoints.
    /// </summary>
    public static readonly DependencyProperty SelectedPlacementProperty = DependencyProperty.Register(nameof(SelectedPlacement),
                                                                            typeof(IEnumerable<AxisValue>),
                                                                            typeof(ChartView),
                                                                            new FrameworkPropertyMetadata(null, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, (d, e) => ((ChartView)d).OnSelectedPlacementChanged((IEnumerable<AxisValue>)e.OldValue, (IEnumerable<AxisValue>)e.NewValue)));

    public IEnumerable<AxisValue> SelectedPlacement
    {
        get { return (IEnumerable<AxisValue>)GetValue(SelectedPlacementProperty); }
        set { SetValue(SelectedPlacementProperty, value); }
    }

    private void OnSelectedPlacementChanged(IEnumerable<AxisValue> oldValue, IEnumerable<AxisValue> newValue)
    {
    }

    #endregion SelectedPlacement DependencyProperty

    #region IsLoading DependencyProperty

    /// <summary>
    /// No change callback; this class only stores the flag.
    /// </summary>
    public static readonly DependencyProperty IsLoadingProperty = DependencyProperty.Register(nameof(IsLoading),
                                                                typeof(bool),
                                                                typeof(ChartView),
                                                                new FrameworkPropertyMetadata(false));

    public bool IsLoading
    {
        get { return Conversions.ToBoolean(GetValue(IsLoadingProperty)); }
        set { SetValue(IsLoadingProperty, value); }
    }

    #endregion IsLoading DependencyProperty

    #region IsSquare DependencyProperty

    /// <summary>
    /// Unlike the selection properties this is not two-way by default; a change triggers a new
    /// measure pass of the chart panel.
    /// </summary>
    public static readonly DependencyProperty IsSquareProperty = DependencyProperty.Register(nameof(IsSquare),
                                                               typeof(bool),
                                                               typeof(ChartView),
                                                               new FrameworkPropertyMetadata(false, (d, e) => ((ChartView)d).OnIsSquareChanged(Conversions.ToBoolean(e.OldValue), Conversions.ToBoolean(e.NewValue))));

    public bool IsSquare
    {
        get { return Conversions.ToBoolean(GetValue(IsSquareProperty)); }
        set { SetValue(IsSquareProperty, value); }
    }

    /// <summary>
    /// Before the template is applied there is no panel to invalidate.
    /// </summary>
    private void OnIsSquareChanged(bool oldValue, bool newValue)
    {
        Panel?.InvalidateMeasure();
    }

    #endregion IsSquare DependencyProperty

    #region Group DependencyProperty
    /// <summary>
    /// Values are read back through Conversions.ToString; the default is null.
    /// </summary>
    public static readonly DependencyProperty GroupProperty = DependencyProperty.Register(nameof(Group),
                                                              typeof(string),
                                                              typeof(ChartView),
                                                              new FrameworkPropertyMetadata(null, (d, e) => ((ChartView)d).OnGroupChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue))));

    public string Group
    {
        get { return Conversions.ToString(GetValue(GroupProperty)); }
        set { SetValue(GroupProperty, value); }
    }

    private void OnGroupChanged(string oldValue, string newValue)
    {
    }
    /// <summary>
    /// Attached property on any element, default false. The GetIsGroupScope and SetIsGroupScope
    /// pair follows the naming that XAML needs to set it as ChartView.IsGroupScope.
    /// </summary>
    public static readonly DependencyProperty IsGroupScopeProperty = DependencyProperty.RegisterAttached("IsGroupScope",
                                                     typeof(bool),
                                                     typeof(ChartView),
                                                     new FrameworkPropertyMetadata(false));

    /// <summary>
    /// Reads the flag through Conversions.ToBoolean; a null element argument fails on the GetValue
    /// call.
    /// </summary>
    public static bool GetIsGroupScope(UIElement element)
    {
        return Conversions.ToBoolean(element.GetValue(IsGroupScopeProperty));
    }

    /// <summary>
    /// Stores the flag as a local value on the given element.
    /// </summary>
    public static void SetIsGroupScope(UIElement element, bool value)
    {
        element.SetValue(IsGroupScopeProperty, value);
    }
    #endregion Group DependencyProperty

    #region NoData DependencyProperty

    /// <summary>
    /// Content shown by the template; this class stores it but, unlike Header, does not add it to
    /// the logical tree.
    /// </summary>
    public static DependencyProperty NoDataContentProperty = DependencyProperty.Register(nameof(NoDataContent),
                                                                             typeof(object),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(null));

    public object NoDataContent
    {
        get { return GetValue(NoDataContentProperty); }
        set { SetValue(NoDataContentProperty, value); }
    }

    /// <summary>
    /// Data template for NoDataContent, stored only.
    /// </summary>
    public static DependencyProperty NoDataContentTemplateProperty = DependencyProperty.Register(nameof(NoDataContentTemplate),
                                                                                typeof(DataTemplate),
                                                                                typeof(ChartView),
                                                                                new FrameworkPropertyMetadata(null));

    public DataTemplate NoDataContentTemplate
    {
        get { return (DataTemplate)GetValue(NoDataContentTemplateProperty); }
        set { SetValue(NoDataContentTemplateProperty, value); }
    }

    #endregion NoData DependencyProperty

    #region Chart DependencyProperty

    /// <summary>
    /// Every change goes through OnChartChanged, which moves the event subscriptions and rebuilds
    /// all axis views.
    /// </summary>
    public static readonly DependencyProperty ChartProperty = DependencyProperty.Register(nameof(Chart),
                                                                             typeof(IChart),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(null, (d, e) => ((ChartView)d).OnChartChanged((IChart)e.OldValue, (IChart)e.NewValue)));

    public IChart Chart
    {
        get { return (IChart)GetValue(ChartProperty); }
        set { SetValue(ChartProperty, value); }
    }

    /// <summary>
    /// Detaches from the old chart, rebuilds the axis views for the new one and asks WPF to
    /// re-query commands, because ZoomToExtents CanExecute depends on Chart. The weak event
    /// managers keep a chart from holding this view alive. Subclasses that override this should
    /// call the base method, or the axis views and subscriptions stay tied to the old chart.
    /// </summary>
    protected virtual void OnChartChanged(IChart oldValue, IChart newValue)
    {
        if (oldValue is not null)
        {
            // The explicit cast requires every chart to implement INotifyPropertyChanged and
            // throws InvalidCastException otherwise. An empty property name registers for changes
            // of any property.
            PropertyChangedEventManager.RemoveHandler((INotifyPropertyChanged)oldValue, OnChartPropertyChanged, string.Empty);

            // Only an observable Axes collection was subscribed, so only that kind is
            // unsubscribed.
            if (oldValue.Axes is INotifyCollectionChanged)
                CollectionChangedEventManager.RemoveHandler((INotifyCollectionChanged)oldValue.Axes, OnAxesCollectionChanged);
        }

        // Inside the callback Chart already returns newValue, so ResetAxes clears the old
        // containers and builds views for the new chart's axes, or leaves the panels empty when
        // the new value is null.
        ResetAxes();
        // Forces CanExecute of ZoomToExtentsCommand to be re-evaluated at once, so buttons bound
        // to it update for the new chart.
        CommandManager.InvalidateRequerySuggested();

        if (newValue is not null)
        {
            PropertyChangedEventManager.RemoveHandler((INotifyPropertyChanged)newValue, OnChartPropertyChanged, string.Empty);

            // An Axes collection that does not implement INotifyCollectionChanged is built once by
            // ResetAxes, and later changes to it are not tracked.
            if (newValue.Axes is INotifyCollectionChanged)
                CollectionChangedEventManager.AddHandler((INotifyCollectionChanged)newValue.Axes, OnAxesCollectionChanged);
        }
    }

    private void OnChartPropertyChanged(object sender, PropertyChangedEventArgs e)
    {
    }

    #endregion Chart DependencyProperty

    #region ChartBackground DependencyProperty

    /// <summary>
    /// Brush for the plot area, stored for the template; the default is null.
    /// </summary>
    public static readonly DependencyProperty ChartBackgroundProperty = DependencyProperty.Register(nameof(ChartBackground),
                                                                             typeof(Brush),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(null));

    public Brush ChartBackground
    {
        get { return (Brush)GetValue(ChartBackgroundProperty); }
        set { SetValue(ChartBackgroundProperty, value); }
    }

    #endregion ChartBackground DependencyProperty

    #region ChartBorder DependencyProperty

    /// <summary>
    /// Brush for the plot area border, stored for the template.
    /// </summary>
    public static readonly DependencyProperty ChartBorderBrushProperty = DependencyProperty.Register(nameof(ChartBorderBrush),
                                                                             typeof(Brush),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(null));

    public Brush ChartBorderBrush
    {
        get { return (Brush)GetValue(ChartBorderBrushProperty); }
        set { SetValue(ChartBorderBrushProperty, value); }
    }

    /// <summary>
    /// The default is a zero Thickness, so no border is drawn unless a style or binding sets one.
    /// </summary>
    public static readonly DependencyProperty ChartBorderThicknessProperty = DependencyProperty.Register(nameof(ChartBorderThickness),
                                                                             typeof(Thickness),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(new Thickness()));

    public Thickness ChartBorderThickness
    {
        get { return (Thickness)GetValue(ChartBorderThicknessProperty); }
        set { SetValue(ChartBorderThicknessProperty, value); }
    }

    #endregion ChartBorder DependencyProperty

    #region ChartVisibility DependencyProperty

    /// <summary>
    /// The default is Visible; this class stores the value without acting on it.
    /// </summary>
    public static readonly DependencyProperty ChartVisibilityProperty = DependencyProperty.Register(nameof(ChartVisibility),
                                                                             typeof(Visibility),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(Visibility.Visible));

    public Visibility ChartVisibility
    {
        get { return (Visibility)GetValue(ChartVisibilityProperty); }
        set { SetValue(ChartVisibilityProperty, value); }
    }

    #endregion ChartVisibility DependencyProperty

    #region CanUserZoom DependencyProperty

    /// <summary>
    /// This class only stores the flag; ZoomToExtentsCommand does not check it.
    /// </summary>
    public static readonly DependencyProperty CanUserZoomProperty = DependencyProperty.Register(nameof(CanUserZoom),
                                                                             typeof(bool),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(false));

    public bool CanUserZoom
    {
        get { return Conversions.ToBoolean(GetValue(CanUserZoomProperty)); }
        set { SetValue(CanUserZoomProperty, value); }
    }

    #endregion CanUserZoom DependencyProperty

    #region Crosshairs DependencyProperty

    /// <summary>
    /// The default crosshairs mode is None; this value is stored only.
    /// </summary>
    public static readonly DependencyProperty CrosshairsProperty = DependencyProperty.Register(nameof(Crosshairs),
                                                                             typeof(ChartCrosshairsMode),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(ChartCrosshairsMode.None));

    public ChartCrosshairsMode Crosshairs
    {
        get { return (ChartCrosshairsMode)GetValue(CrosshairsProperty); }
        set { SetValue(CrosshairsProperty, value); }
    }

    #endregion Crosshairs DependencyProperty

    #region CrosshairsGroupMode DependencyProperty

    /// <summary>
    /// Stored only; the default is ChartCrosshairsMode.None.
    /// </summary>
    public static readonly DependencyProperty CrosshairsGroupModeProperty = DependencyProperty.Register(nameof(CrosshairsGroupMode),
                                                                             typeof(ChartCrosshairsMode),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(ChartCrosshairsMode.None));


    public ChartCrosshairsMode CrosshairsGroupMode
    {
        get { return (ChartCrosshairsMode)GetValue(CrosshairsGroupModeProperty); }
        set { SetValue(CrosshairsGroupModeProperty, value); }
    }

    #endregion CrosshairsGroupMode DependencyProperty

    #region SubselectionCrosshairs DependencyProperty

    /// <summary>
    /// Stored only; the default is ChartCrosshairsMode.None.
    /// </summary>
    public static readonly DependencyProperty SubselectionCrosshairsProperty = DependencyProperty.Register(nameof(SubselectionCrosshairs),
                                                                 typeof(ChartCrosshairsMode),
                                                                 typeof(ChartView),
                                                                 new FrameworkPropertyMetadata(ChartCrosshairsMode.None));

    public ChartCrosshairsMode SubselectionCrosshairs
    {
        get { return (ChartCrosshairsMode)GetValue(SubselectionCrosshairsProperty); }
        set { SetValue(SubselectionCrosshairsProperty, value); }
    }

    #endregion SubselectionCrosshairs DependencyProperty

    #region Header DependencyProperty

    /// <summary>
    /// Reuses HeaderedContentControl's property through AddOwner, so styles and bindings written
    /// for that property apply here. The metadata adds a callback that maintains HasHeader and the
    /// logical tree.
    /// </summary>
    public static DependencyProperty HeaderProperty = HeaderedContentControl.HeaderProperty.AddOwner(typeof(ChartView),
                                                                            new FrameworkPropertyMetadata(null, OnHeaderChanged));

    public object Header
    {
        get { return GetValue(HeaderProperty); }
        set { SetValue(HeaderProperty, value); }
    }

    /// <summary>
    /// HasHeader can only be set through its private key, so the static callback sets it before
    /// calling the virtual instance hook. Any non-null header, even an empty string, counts as
    /// present.
    /// </summary>
    private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var control = (ChartView)d;
        control.SetValue(HasHeaderPropertyKey, e.NewValue is not null);
        control.OnHeaderChanged(e.OldValue, e.NewValue);
    }

    /// <summary>
    /// Moving the old header out of the logical tree and the new one in keeps this in line with
    /// LogicalChildren. Overrides should call the base method to keep that.
    /// </summary>
    protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
    {
        RemoveLogicalChild(oldHeader);
        AddLogicalChild(newHeader);
    }

    /// <summary>
    /// The key is private, so only this class can change HasHeader; outside code can read it or
    /// bind to it.
    /// </summary>
    private static DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader",
                                                                                 typeof(bool),
                                                                                 typeof(ChartView),
                                                                                 new FrameworkPropertyMetadata(false));


    /// <summary>
    /// Public read-only property exposed from the private key for bindings and triggers.
    /// </summary>
    public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

    public bool HasHeader
    {
        get { return Conversions.ToBoolean(GetValue(HasHeaderProperty)); }
        private set { SetValue(HasHeaderPropertyKey, value); }
    }

    #endregion Header DependencyProperty

    #region HeaderTemplate DependencyProperty

    /// <summary>
    /// Shares HeaderedContentControl's HeaderTemplate property; the callback forwards to an empty
    /// virtual hook that subclasses can override.
    /// </summary>
    public static DependencyProperty HeaderTemplateProperty = HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(ChartView),
                                                                     new FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));

    public DataTemplate HeaderTemplate
    {
        get { return (DataTemplate)GetValue(HeaderTemplateProperty); }
        set { SetValue(HeaderTemplateProperty, value); }
    }

    private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        ((ChartView)d).OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
    }

    /// <summary>
    /// Empty hook for subclasses that react to a new header template.
    /// </summary>
    protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
    {
    }
    #endregion HeaderTemplate DependencyProperty

    #region HeaderTemplateSelector DependencyProperty

    /// <summary>
    /// Shares HeaderedContentControl's selector property; the change reaches an empty virtual hook.
    /// </summary>
    public static DependencyProperty HeaderTemplateSelectorProperty = HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(ChartView),
                                                                            new FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));

    public DataTemplateSelector HeaderTemplateSelector
    {
        get { return (DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty); }
        set { SetValue(HeaderTemplateSelectorProperty, value); }
    }

    private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        ((ChartView)d).OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
    }

    protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
    {
    }

    #endregion HeaderTemplateSelector DependencyProperty

    #region HeaderStringFormat DependencyProperty

    /// <summary>
    /// Shares HeaderedContentControl's string format property; old and new values pass through
    /// Conversions.ToString before reaching the hook.
    /// </summary>
    public static DependencyProperty HeaderStringFormatProperty = HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(ChartView),
                                                                       new FrameworkPropertyMetadata(null, OnHeaderStringFormatChanged));

    public string HeaderStringFormat
    {
        get { return Conversions.ToString(GetValue(HeaderStringFormatProperty)); }
        set { SetValue(HeaderStringFormatProperty, value); }
    }

    private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        ((ChartView)d).OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
    }

    protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
    {
    }

    #endregion HeaderStringFormat DependencyProperty

    #region Footer DependencyProperty

    /// <summary>
    /// Mirrors Header: a change updates HasFooter and moves the footer in the logical tree.
    /// </summary>
    public static DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(ChartView),
                                                                          new FrameworkPropertyMetadata(null, OnFooterChanged));

    public object Footer
    {
        get { return GetValue(FooterProperty); }
        set { SetValue(FooterProperty, value); }
    }

    /// <summary>
    /// Sets the read-only HasFooter flag through its key first, then calls the overridable hook.
    /// </summary>
    private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        var control = (ChartView)d;
        control.SetValue(HasFooterPropertyKey, e.NewValue is not null);
        control.OnFooterChanged(e.OldValue, e.NewValue);
    }

    /// <summary>
    /// Keeps the logical tree matching LogicalChildren, which also yields Footer; overrides should
    /// call the base method.
    /// </summary>
    protected virtual void OnFooterChanged(object oldFooter, object newFooter)
    {
        RemoveLogicalChild(oldFooter);
        AddLogicalChild(newFooter);
    }

    /// <summary>
    /// Private key, so only this class can write HasFooter.
    /// </summary>
    private static DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter",
                                                                                 typeof(bool),
                                                                                 typeof(ChartView),
                                                                                 new FrameworkPropertyMetadata(false));

    public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

    public bool HasFooter
    {
        get { return Conversions.ToBoolean(GetValue(HasFooterProperty)); }
        private set { SetValue(HasFooterPropertyKey, value); }
    }

    #endregion Footer DependencyProperty

    #region FooterTemplate DependencyProperty

    /// <summary>
    /// Footer template; the change reaches an empty virtual hook.
    /// </summary>
    public static DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(ChartView),
                                                                    new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));

    public DataTemplate FooterTemplate
    {
        get { return (DataTemplate)GetValue(FooterTemplateProperty); }
        set { SetValue(FooterTemplateProperty, value); }
    }

    private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        ((ChartView)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
    }

    protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
    {
    }
    #endregion FooterTemplate DependencyProperty

    #region FooterTemplateSelector DependencyProperty

    /// <summary>
    /// Footer template selector; the change reaches an empty virtual hook.
    /// </summary>
    public static DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(ChartView),
                                                                            new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));

    public DataTemplateSelector FooterTemplateSelector
    {
        get { return (DataTemplateSelector)GetValue(FooterTemplateSelectorProperty); }
        set { SetValue(FooterTemplateSelectorProperty, value); }
    }

    private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        ((ChartView)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
    }

    protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
    {
    }

    #endregion FooterTemplateSelector DependencyProperty

    #region FooterStringFormat DependencyProperty

    /// <summary>
    /// Footer string format; values are converted with Conversions.ToString before reaching the
    /// hook.
    /// </summary>
    public static DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(ChartView),
                                                                       new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));

    public string FooterStringFormat
    {
        get { return Conversions.ToString(GetValue(FooterStringFormatProperty)); }
        set { SetValue(FooterStringFormatProperty, value); }
    }

    private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
    {
        ((ChartView)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
    }

    protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
    {
    }

    #endregion FooterStringFormat DependencyProperty

    #region Commands

    /// <summary>
    /// Enabled only when a chart exists and at least one axis is not at its extents. With two axes
    /// where one is zoomed in, All is false and the command is enabled. With no axes at all, All
    /// returns true, so the command stays disabled.
    /// </summary>
    protected virtual void OnCanExecuteZoomToExtents(CanExecuteRoutedEventArgs e)
    {
        e.CanExecute = Chart is not null && !Chart.Axes.All(x => x.IsZoomedToExtents());
    }

    /// <summary>
    /// Prefers zooming through ChartZoomTool with the chart panel once the template is applied, and
    /// falls back to the chart's own ZoomToExtents before that. With neither a panel nor a chart it
    /// does nothing.
    /// </summary>
    protected virtual void OnExecutedZoomToExtents(ExecutedRoutedEventArgs e)
    {
        if (_Panel is not null)
            ChartZoomTool.ZoomToExtents(_Panel);
        else if (Chart is not null)
            Chart.ZoomToExtents();
    }
    #endregion Commands

    #region AxisTopContent DependencyProperty

    /// <summary>
    /// Content shown above the top axes. Its change handler moves it in the logical tree, but no
    /// HasAxisTopContent flag is kept.
    /// </summary>
    public static DependencyProperty AxisTopContentProperty = DependencyProperty.Register(nameof(AxisTopContent),
                                                                             typeof(object),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(null, (d, e) => ((ChartView)d).OnAxisTopContentChanged(e.OldValue, e.NewValue)));

    public object AxisTopContent
    {
        get { return GetValue(AxisTopContentProperty); }
        set { SetValue(AxisTopContentProperty, value); }
    }

    /// <summary>
    /// Removes the old content from the logical tree and adds the new content; overrides should
    /// call the base method.
    /// </summary>
    protected virtual void OnAxisTopContentChanged(object oldAxisTopContent, object newAxisTopContent)
    {
        RemoveLogicalChild(oldAxisTopContent);
        AddLogicalChild(newAxisTopContent);
    }

    /// <summary>
    /// Template for AxisTopContent, stored only.
    /// </summary>
    public static DependencyProperty AxisTopContentTemplateProperty = DependencyProperty.Register(nameof(AxisTopContentTemplate),
                                                                typeof(DataTemplate),
                                                                typeof(ChartView),
                                                                new FrameworkPropertyMetadata(null));

    public DataTemplate AxisTopContentTemplate
    {
        get { return (DataTemplate)GetValue(AxisTopContentTemplateProperty); }
        set { SetValue(AxisTopContentTemplateProperty, value); }
    }

    public static DependencyProperty AxisTopContentTemplateSelectorProperty = DependencyProperty.Register(nameof(AxisTopContentTemplateSelector),
                                                                typeof(DataTemplateSelector),
                                                                typeof(ChartView),
                                                                new FrameworkPropertyMetadata(null));

    public DataTemplateSelector AxisTopContentTemplateSelector
    {
        get { return (DataTemplateSelector)GetValue(AxisTopContentTemplateSelectorProperty); }
        set { SetValue(AxisTopContentTemplateSelectorProperty, value); }
    }

    public static DependencyProperty AxisTopContentStringFormatProperty = DependencyProperty.Register(nameof(AxisTopContentStringFormat),
                                                               typeof(string),
                                                               typeof(ChartView),
                                                               new FrameworkPropertyMetadata(null));

    public string AxisTopContentStringFormat
    {
        get { return Conversions.ToString(GetValue(AxisTopContentStringFormatProperty)); }
        set { SetValue(AxisTopContentStringFormatProperty, value); }
    }

    #endregion AxisTopContent DependencyProperty

    #region AxisBottomContent DependencyProperty

    /// <summary>
    /// Content for the bottom axis area; LogicalChildren yields it alongside Header and Footer.
    /// </summary>
    public static DependencyProperty AxisBottomContentProperty = DependencyProperty.Register(nameof(AxisBottomContent),
                                                                             typeof(object),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(null, (d, e) => ((ChartView)d).OnAxisBottomContentChanged(e.OldValue, e.NewValue)));

    public object AxisBottomContent
    {
        get
        {
            return GetValue(AxisBottomContentProperty);
        }
        set { SetValue(AxisBottomContentProperty, value); }
    }

    /// <summary>
    /// Same logical tree handling as AxisTopContent; overrides should call the base method.
    /// </summary>
    protected virtual void OnAxisBottomContentChanged(object oldAxisBottomContent, object newAxisBottomContent)
    {
        RemoveLogicalChild(oldAxisBottomContent);
        AddLogicalChild(newAxisBottomContent);
    }

    /// <summary>
    /// Template for AxisBottomContent, stored only.
    /// </summary>
    public static DependencyProperty AxisBottomContentTemplateProperty = DependencyProperty.Register(nameof(AxisBottomContentTemplate),
                                                                typeof(DataTemplate),
                                                                typeof(ChartView),
                                                                new FrameworkPropertyMetadata(null));

    public DataTemplate AxisBottomContentTemplate
    {
        get { return (DataTemplate)GetValue(AxisBottomContentTemplateProperty); }
        set { SetValue(AxisBottomContentTemplateProperty, value); }
    }

    public static DependencyProperty AxisBottomContentTemplateSelectorProperty = DependencyProperty.Register(nameof(AxisBottomContentTemplateSelector),
                                                                typeof(DataTemplateSelector),
                                                                typeof(ChartView),
                                                                new FrameworkPropertyMetadata(null));

    public DataTemplateSelector AxisBottomContentTemplateSelector
    {
        get { return (DataTemplateSelector)GetValue(AxisBottomContentTemplateSelectorProperty); }
        set { SetValue(AxisBottomContentTemplateSelectorProperty, value); }
    }

    public static DependencyProperty AxisBottomContentStringFormatProperty = DependencyProperty.Register(nameof(AxisBottomContentStringFormat),
                                                               typeof(string),
                                                               typeof(ChartView),
                                                               new FrameworkPropertyMetadata(null));

    public string AxisBottomContentStringFormat
    {
        get { return Conversions.ToString(GetValue(AxisBottomContentStringFormatProperty)); }
        set { SetValue(AxisBottomContentStringFormatProperty, value); }
    }

    #endregion AxisBottomContent DependencyProperty

    #region MinWidthLeftAxes DependencyProperty

    /// <summary>
    /// The default must be the double literal 0.0. A plain 0 would be boxed as an int and make
    /// DependencyProperty.Register throw for a double property.
    /// </summary>
    public static readonly DependencyProperty MinWidthLeftAxesProperty = DependencyProperty.Register(nameof(MinWidthLeftAxes),
                                                                             typeof(double),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(0.0));

    public double MinWidthLeftAxes
    {
        get { return Conversions.ToDouble(GetValue(MinWidthLeftAxesProperty)); }
        set { SetValue(MinWidthLeftAxesProperty, value); }
    }

    #endregion MinWidthLeftAxes DependencyProperty

    #region MinWidthRightAxes DependencyProperty

    public static readonly DependencyProperty MinWidthRightAxesProperty = DependencyProperty.Register(nameof(MinWidthRightAxes),
                                                                             typeof(double),
                                                                             typeof(ChartView),
                                                                             new FrameworkPropertyMetadata(0.0));

    public double MinWidthRightAxes
    {
        get { return Conversions.ToDouble(GetValue(MinWidthRightAxesProperty)); }
        set { SetValue(MinWidthRightAxesProperty, value); }
    }

    #endregion MinWidthRightAxes DependencyProperty


    #endregion properties

    #region GetTemplateChild

    /// <summary>
    /// Releases the previous chart panel, looks up all five parts again and makes the new panel
    /// point back at this view. ResetAxes runs last so the axis views are built against the panels
    /// just found, and this is the first point where AddAxes can build anything.
    /// </summary>
    public override void OnApplyTemplate()
    {
        // A panel from a previously applied template has its Owner cleared before the field is
        // replaced, so the discarded panel no longer refers to this view.
        if (_Panel is not null)
            _Panel.Owner = null!;


        // Each lookup yields null when its part is absent, so a template may leave out any of the
        // axis panels.
        this.SetPart(ref _Panel, PART_ChartPanel);
        this.SetPart(ref _LeftAxesPanel, PART_LeftAxes);
        this.SetPart(ref _TopAxesPanel, PART_TopAxes);
        this.SetPart(ref _RightAxesPanel, PART_RightAxes);
        this.SetPart(ref _BottomAxesPanel, PART_BottomAxes);

        if (_Panel is not null)
            _Panel.Owner = this;

        ResetAxes();
    }

    /// <summary>
    /// Mirrors an open triggered by the popup itself into the bindable property; when the property
    /// caused the open, the value is unchanged and no callback runs.
    /// </summary>
    private void OnSelectionPopupOpened(object sender, EventArgs e)
    {
        SelectionPopupIsOpen = true;
    }

    /// <summary>
    /// Clears the selection before lowering the flag. Setting SelectedPoints to null runs
    /// OnSelectedPointsChanged, so an active selection tool receives SelectViewportFromData with
    /// null.
    /// </summary>
    private void OnSelectionPopupClosed(object sender, EventArgs e)
    {
        SelectedPoints = null;
        SelectedPlacement = null;
        SelectionPopupIsOpen = false;
    }

    /// <summary>
    /// The AxisView children are collected into an array first, because clearing the panels
    /// afterwards would empty the lazily queried collections. Each collected view then gets
    /// ClearContainer after it has left its panel. Children that are not AxisView are removed
    /// without notice.
    /// </summary>
    private void ClearPanels()
    {
        var containers = AxisPanels
            .SelectMany(x => x.Children.OfType<AxisView>())
            .ToArray();

        foreach (var panel in AxisPanels)
            panel.Children.Clear();

        foreach (var container in containers)
            container.ClearContainer();
    }

    /// <summary>
    /// The as cast yields null instead of throwing when a part is absent or has another type. For
    /// example, a PART_LeftAxes that is a Border rather than a Panel leaves the field null.
    /// </summary>
    private void SetPart<T>(ref T panel, string partName) where T : UIElement
    {
        panel = GetTemplateChild(partName) as T;
    }

    #endregion GetTemplateChild

    #region Axes

    /// <summary>
    /// Only Add is applied one item at a time. Remove, Replace and Move call helpers that rebuild
    /// every axis view, and Reset rebuilds directly.
    /// </summary>
    private void OnAxesCollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
    {
        switch (e.Action)
        {
            case NotifyCollectionChangedAction.Add:
                AddAxes(e.NewItems);
                break;
            case NotifyCollectionChangedAction.Remove:
                RemoveAxes(e.OldItems);
                break;
            case NotifyCollectionChangedAction.Replace:
                ReplaceAxes(e.OldItems, e.NewItems);
                break;
            case NotifyCollectionChangedAction.Move:
                MoveAxes(e.NewItems, e.OldStartingIndex, e.NewStartingIndex);
                break;
            case NotifyCollectionChangedAction.Reset:
                ResetAxes();
                break;
        }
    }

    /// <summary>
    /// A Binding with a Source and no Path binds AxisView.Axis to the axis object itself.
    /// PrepareContainer then ties the new view to the chart panel.
    /// </summary>
    private AxisView GenerateAxisContainer(IAxis axis, ChartPanel panel)
    {
        var axisContainer = new AxisView();

        axisContainer.SetBinding(AxisView.AxisProperty, new Binding() { Source = axis });
        axisContainer.PrepareContainer(panel);

        return axisContainer;
    }

    /// <summary>
    /// Picks the panel that matches the axis position. When the position has no case here or its
    /// panel is absent, the container is built but never added to any panel.
    /// </summary>
    private void AddContainer(IAxis axis, AxisView container)
    {
        Panel? parent = null;

        switch (axis.Position)
        {
            case AxisPosition.Left:
                parent = _LeftAxesPanel;
                break;
            case AxisPosition.Right:
                parent = _RightAxesPanel;
                break;
            case AxisPosition.Top:
                parent = _TopAxesPanel;
                break;
            case AxisPosition.Bottom:
                parent = _BottomAxesPanel;
                break;
        }

        if (parent is not null)
            parent.Children.Add(container);
    }

    /// <summary>
    /// Does nothing until the chart panel exists. The foreach casts every item to IAxis, so any
    /// other item type throws InvalidCastException. Within each axis panel, views are appended in
    /// collection order.
    /// </summary>
    private void AddAxes(System.Collections.IEnumerable axes)
    {
        if (axes is not null && Panel is not null)
        {
            foreach (IAxis axis in axes)
            {
                var axisContainer = GenerateAxisContainer(axis, Panel);
                AddContainer(axis, axisContainer);
            }
        }
    }

    /// <summary>
    /// The removed items are ignored; the whole set of axis views is rebuilt from the chart's
    /// current Axes.
    /// </summary>
    private void RemoveAxes(System.Collections.IEnumerable axes)
    { 
        ResetAxes();
    }

    /// <summary>
    /// The indexes are ignored; a full rebuild restores the new order, because ResetAxes appends
    /// the views in collection order.
    /// </summary>
    private void MoveAxes(System.Collections.IEnumerable axes, int oldPosition, int newPosition)
    { 
        ResetAxes();
    }

    /// <summary>
    /// Rebuilds everything rather than swapping only the replaced views.
    /// </summary>
    private void ReplaceAxes(System.Collections.IEnumerable oldAxes, System.Collections.IEnumerable newAxes)
    { 
        ResetAxes();
    }

    /// <summary>
    /// Clears every axis panel and builds views from the current Chart. When Chart is null, AddAxes
    /// receives null and the panels stay empty.
    /// </summary>
    private void ResetAxes()
    {
        ClearPanels();
        AddAxes(Chart?.Axes);
    }

    #endregion Axes
}
