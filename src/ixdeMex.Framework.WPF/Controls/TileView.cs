/*
 * A ListBox subclass whose item containers are TileViewItem objects, with a header and footer and
 * four padding guidelines added. Of the grid settings, only GridSize and GridSpacing are read
 * here, by GetPosition, which turns a pixel point into a zero-based column and row on a square
 * pitch. Changing either ShowGuidelines or Padding runs UpdateGuidelines, which recomputes eight
 * read-only properties giving each guideline's visibility and margin. Header and Footer become
 * logical children as they are set, and LogicalChildren reports them ahead of the base children.
 * The other grid, loading and brush properties only hold values for styles and bindings to read.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using ixdeMex.Framework.WPF.Interactivity;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Item containers, grid hit-testing and guideline state all live here; the visual layout comes
    /// from the default style that the static constructor selects by this type.
    /// </summary>
    public class TileView : ListBox, IDropPosition
    {
        private TilePanel _TilePanel;

        #region IsLoading (bool)
        /// <summary>
        /// A plain flag defaulting to false with no change callback, so setting it runs no code in
        /// this class; whatever reacts to it must read it from a style or binding.
        /// </summary>
        public static DependencyProperty IsLoadingProperty = DependencyProperty.Register("IsLoading", typeof(bool), typeof(TileView), new FrameworkPropertyMetadata(false));

        public bool IsLoading
        {
            get { return (bool)GetValue(IsLoadingProperty); }
            set { SetValue(IsLoadingProperty, value); }
        }
        #endregion IsLoading (bool)

        #region LoadingTemplate (DataTemplate)
        /// <summary>
        /// Defaults to null and has no callback; like IsLoading it is only stored, never read by
        /// this class.
        /// </summary>
        public static readonly DependencyProperty LoadingTemplateProperty = DependencyProperty.Register("LoadingTemplate", typeof(DataTemplate), typeof(TileView), new FrameworkPropertyMetadata(null));

        public DataTemplate LoadingTemplate
        {
            get { return (DataTemplate)GetValue(LoadingTemplateProperty); }
            set { SetValue(LoadingTemplateProperty, value); }
        }
        #endregion LoadingTemplate (DataTemplate)


        #region GridSize (double)
        /// <summary>
        /// Cell size in device-independent units, default 48. GetPosition adds GridSpacing to it to
        /// get the pitch of one cell, 53 with both defaults.
        /// </summary>
        public static readonly DependencyProperty GridSizeProperty = DependencyProperty.Register("GridSize", typeof(double), typeof(TileView), new FrameworkPropertyMetadata(48.0));

        public double GridSize
        {
            get { return (double)GetValue(GridSizeProperty); }
            set { SetValue(GridSizeProperty, value); }
        }
        #endregion GridSize (double)

        #region GridSpacing (double)
        /// <summary>
        /// Gap between cells, default 5, counted once per cell in the GetPosition pitch rather than
        /// only between cells.
        /// </summary>
        public static readonly DependencyProperty GridSpacingProperty = DependencyProperty.Register("GridSpacing", typeof(double), typeof(TileView), new FrameworkPropertyMetadata(5.0));

        public double GridSpacing
        {
            get { return (double)GetValue(GridSpacingProperty); }
            set { SetValue(GridSpacingProperty, value); }
        }
        #endregion GridSpacing (double)

        #region GridWidth (double)
        public static readonly DependencyProperty GridWidthProperty = DependencyProperty.Register("GridWidth", typeof(double), typeof(TileView), new FrameworkPropertyMetadata(0.0));

        public double GridWidth
        {
            get { return (double)GetValue(GridWidthProperty); }
            set { SetValue(GridWidthProperty, value); }
        }
        #endregion GridWidth (double)

        #region GridHeight (double)
        public static readonly DependencyProperty GridHeightProperty = DependencyProperty.Register("GridHeight", typeof(double), typeof(TileView), new FrameworkPropertyMetadata(0.0));

        public double GridHeight
        {
            get { return (double)GetValue(GridHeightProperty); }
            set { SetValue(GridHeightProperty, value); }
        }
        #endregion GridHeight (double)

        #region GridBackground (Brush)
        public static readonly DependencyProperty GridBackgroundProperty = DependencyProperty.Register("GridBackground", typeof(Brush), typeof(TileView), new FrameworkPropertyMetadata(null, OnGridBackgroundUpdated));

        public Brush GridBackground
        {
            get { return (Brush)GetValue(GridBackgroundProperty); }
            set { SetValue(GridBackgroundProperty, value); }
        }

        private static void OnGridBackgroundUpdated(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {

        }
        #endregion GridBackground (Brush)


        #region ShowGrid (bool)
        /// <summary>
        /// Stored flag with no callback, defaulting to false; nothing in this class reads it.
        /// </summary>
        public static readonly DependencyProperty ShowGridProperty = DependencyProperty.Register("ShowGrid", typeof(bool), typeof(TileView), new FrameworkPropertyMetadata(false));

        public bool ShowGrid
        {
            get { return (bool)GetValue(ShowGridProperty); }
            set { SetValue(ShowGridProperty, value); }
        }
        #endregion ShowGrid (bool)

        #region ShowGuidelines (bool)
        /// <summary>
        /// The callback reruns UpdateGuidelines, so toggling this flag immediately shows or
        /// collapses every guideline whose padding side is at least 1.
        /// </summary>
        public static readonly DependencyProperty ShowGuidelinesProperty = DependencyProperty.Register("ShowGuidelines", typeof(bool), typeof(TileView), new FrameworkPropertyMetadata(false, (d, e) => ((TileView)d).UpdateGuidelines()));

        public bool ShowGuidelines
        {
            get { return (bool)GetValue(ShowGuidelinesProperty); }
            set { SetValue(ShowGuidelinesProperty, value); }
        }
        #endregion ShowGuidelines (bool)

        #region GuidlinesBrush (Brush)
        /// <summary>
        /// Only stored here, default null; UpdateGuidelines does not touch it, so changing the
        /// brush does not recompute visibility or positions.
        /// </summary>
        public static readonly DependencyProperty GuidlinesBrushProperty = DependencyProperty.Register("GuidlinesBrush", typeof(Brush), typeof(TileView), new FrameworkPropertyMetadata(null));

        public Brush GuidlinesBrush
        {
            get { return (Brush)GetValue(GuidlinesBrushProperty); }
            set { SetValue(GuidlinesBrushProperty, value); }
        }
        #endregion GuidlinesBrush (Brush)

        #region LeftGuidelineVisibility (Visibility)
        /// <summary>
        /// The key stays private so only UpdateGuidelines can write the value, while the public
        /// DependencyProperty lets styles and bindings read it. It starts Collapsed, which agrees
        /// with ShowGuidelines starting false. The other three visibility properties follow the
        /// same pattern.
        /// </summary>
        private static readonly DependencyPropertyKey LeftGuidelineVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("LeftGuidelineVisibility", typeof(System.Windows.Visibility), typeof(TileView), new FrameworkPropertyMetadata(Visibility.Collapsed));
        public static readonly DependencyProperty LeftGuidelineVisibilityProperty = LeftGuidelineVisibilityPropertyKey.DependencyProperty;

        public Visibility LeftGuidelineVisibility
        {
            get { return (Visibility)GetValue(LeftGuidelineVisibilityProperty); }
            private set { SetValue(LeftGuidelineVisibilityPropertyKey, value); }
        }
        #endregion LeftGuidelineVisibility (Visibility)

        #region TopGuidelineVisibility (Visibility)
        private static readonly DependencyPropertyKey TopGuidelineVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("TopGuidelineVisibility", typeof(System.Windows.Visibility), typeof(TileView), new FrameworkPropertyMetadata(Visibility.Collapsed));
        public static readonly DependencyProperty TopGuidelineVisibilityProperty = TopGuidelineVisibilityPropertyKey.DependencyProperty;

        public Visibility TopGuidelineVisibility
        {
            get { return (Visibility)GetValue(TopGuidelineVisibilityProperty); }
            private set { SetValue(TopGuidelineVisibilityPropertyKey, value); }
        }
        #endregion TopGuidelineVisibility (Visibility)

        #region RightGuidelineVisibility (Visibility)
        private static readonly DependencyPropertyKey RightGuidelineVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("RightGuidelineVisibility", typeof(System.Windows.Visibility), typeof(TileView), new FrameworkPropertyMetadata(Visibility.Collapsed));
        public static readonly DependencyProperty RightGuidelineVisibilityProperty = RightGuidelineVisibilityPropertyKey.DependencyProperty;

        public Visibility RightGuidelineVisibility
        {
            get { return (Visibility)GetValue(RightGuidelineVisibilityProperty); }
            private set { SetValue(RightGuidelineVisibilityPropertyKey, value); }
        }
        #endregion RightGuidelineVisibility (Visibility)

        #region BottomGuidelineVisibility (Visibility)
        private static readonly DependencyPropertyKey BottomGuidelineVisibilityPropertyKey = DependencyProperty.RegisterReadOnly("BottomGuidelineVisibility", typeof(System.Windows.Visibility), typeof(TileView), new FrameworkPropertyMetadata(Visibility.Collapsed));
        public static readonly DependencyProperty BottomGuidelineVisibilityProperty = BottomGuidelineVisibilityPropertyKey.DependencyProperty;

        public Visibility BottomGuidelineVisibility
        {
            get { return (Visibility)GetValue(BottomGuidelineVisibilityProperty); }
            private set { SetValue(BottomGuidelineVisibilityPropertyKey, value); }
        }
        #endregion BottomGuidelineVisibility (Visibility)

        #region LeftGuidelinePosition (Thickness)
        /// <summary>
        /// Defaults to an all-zero Thickness and keeps it until ShowGuidelines or Padding first
        /// changes, because UpdateGuidelines is not called at construction. The other three
        /// position properties work the same way.
        /// </summary>
        private static readonly DependencyPropertyKey LeftGuidelinePositionPropertyKey = DependencyProperty.RegisterReadOnly("LeftGuidelinePosition", typeof(System.Windows.Thickness), typeof(TileView), new FrameworkPropertyMetadata(new Thickness()));
        public static readonly DependencyProperty LeftGuidelinePositionProperty = LeftGuidelinePositionPropertyKey.DependencyProperty;

        public Thickness LeftGuidelinePosition
        {
            get { return (Thickness)GetValue(LeftGuidelinePositionProperty); }
            private set { SetValue(LeftGuidelinePositionPropertyKey, value); }
        }
        #endregion LeftGuidelinePosition (Thickness)

        #region TopGuidelinePosition (Thickness)
        private static readonly DependencyPropertyKey TopGuidelinePositionPropertyKey = DependencyProperty.RegisterReadOnly("TopGuidelinePosition", typeof(System.Windows.Thickness), typeof(TileView), new FrameworkPropertyMetadata(new Thickness()));
        public static readonly DependencyProperty TopGuidelinePositionProperty = TopGuidelinePositionPropertyKey.DependencyProperty;

        public Thickness TopGuidelinePosition
        {
            get { return (Thickness)GetValue(TopGuidelinePositionProperty); }
            private set { SetValue(TopGuidelinePositionPropertyKey, value); }
        }
        #endregion TopGuidelinePosition (Thickness)

        #region RightGuidelinePosition (Thickness)
        private static readonly DependencyPropertyKey RightGuidelinePositionPropertyKey = DependencyProperty.RegisterReadOnly("RightGuidelinePosition", typeof(System.Windows.Thickness), typeof(TileView), new FrameworkPropertyMetadata(new Thickness()));
        public static readonly DependencyProperty RightGuidelinePositionProperty = RightGuidelinePositionPropertyKey.DependencyProperty;

        public Thickness RightGuidelinePosition
        {
            get { return (Thickness)GetValue(RightGuidelinePositionProperty); }
            private set { SetValue(RightGuidelinePositionPropertyKey, value); }
        }
        #endregion RightGuidelinePosition (Thickness)

        #region BottomGuidelinePosition (Thickness)
        private static readonly DependencyPropertyKey BottomGuidelinePositionPropertyKey = DependencyProperty.RegisterReadOnly("BottomGuidelinePosition", typeof(System.Windows.Thickness), typeof(TileView), new FrameworkPropertyMetadata(new Thickness()));
        public static readonly DependencyProperty BottomGuidelinePositionProperty = BottomGuidelinePositionPropertyKey.DependencyProperty;

        public Thickness BottomGuidelinePosition
        {
            get { return (Thickness)GetValue(BottomGuidelinePositionProperty); }
            private set { SetValue(BottomGuidelinePositionPropertyKey, value); }
        }
        #endregion BottomGuidelinePosition (Thickness)

        #region Header (object)
        /// <summary>
        /// AddOwner reuses HeaderedContentControl.HeaderProperty rather than registering a new one,
        /// so setters and bindings aimed at that property also target this control. The callback
        /// writes HasHeader first, so an OnHeaderChanged override already sees the new flag.
        /// </summary>
        public static readonly DependencyProperty HeaderProperty = System.Windows.Controls.HeaderedContentControl.HeaderProperty.AddOwner(typeof(TileView), new FrameworkPropertyMetadata(null, (d, e) =>
                    {
                        var c = (TileView)d;
                        c.SetValue(HasHeaderPropertyKey, e.NewValue != null);
                        c.OnHeaderChanged(e.OldValue, e.NewValue);
                    }));

        public object Header
        {
            get { return GetValue(HeaderProperty); }
            set { SetValue(HeaderProperty, value); }
        }

        /// <summary>
        /// Swaps which object is registered as a logical child, so that property inheritance and
        /// resource lookup reach a header object that is not in the item list. Overrides should
        /// keep the base call or the old header stays attached.
        /// </summary>
        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            RemoveLogicalChild(oldHeader);
            AddLogicalChild(newHeader);
        }

        /// <summary>
        /// Yields Header, then Footer, skipping either when null, then every child the ListBox base
        /// reports. The order matters only to code that walks the logical tree; with neither header
        /// nor footer set, the sequence is exactly the base one.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            get
            {
                if (Header != null)
                    yield return Header;

                if (Footer != null)
                    yield return Footer;

                var t = base.LogicalChildren;
                while (t.MoveNext())
                {
                    yield return t.Current;
                }
            }
        }
        #endregion Header (object)

        #region HasHeader (bool)
        /// <summary>
        /// Read-only mirror of Header != null, written only from the Header callback. A header of
        /// any non-null value, even an empty string, makes it true.
        /// </summary>
        private static readonly DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(TileView), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;
        public bool HasHeader
        {
            get { return (bool)GetValue(HasHeaderProperty); }
            private set { SetValue(HasHeaderPropertyKey, value); }
        }
        #endregion HasHeader (bool)

        #region HeaderTemplate (DataTemplate)
        /// <summary>
        /// Shares the HeaderedContentControl property through AddOwner and forwards each change to
        /// the virtual hook below with both values cast to DataTemplate.
        /// </summary>
        public static readonly DependencyProperty HeaderTemplateProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(TileView), new FrameworkPropertyMetadata(null, (d, e) => ((TileView)d).OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue)));

        public DataTemplate HeaderTemplate
        {
            get { return (DataTemplate)GetValue(HeaderTemplateProperty); }
            set { SetValue(HeaderTemplateProperty, value); }
        }

        /// <summary>
        /// Runs on every HeaderTemplate change and does nothing here, so a subclass override can
        /// skip the base call. The same holds for the selector and string-format hooks below.
        /// </summary>
        protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
        {
        }
        #endregion HeaderTemplate (DataTemplate)

        #region HeaderTemplateSelector (DataTemplateSelector)
        /// <summary>
        /// Same AddOwner-and-forward pattern as HeaderTemplate, for the selector that picks the
        /// header template.
        /// </summary>
        public static readonly DependencyProperty HeaderTemplateSelectorProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(TileView), new FrameworkPropertyMetadata(null, (d, e) => ((TileView)d).OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue)));

        public DataTemplateSelector HeaderTemplateSelector
        {
            get { return (DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty); }
            set { SetValue(HeaderTemplateSelectorProperty, value); }
        }

        protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
        {
        }
        #endregion HeaderTemplateSelector (DataTemplateSelector)

        #region HeaderStringFormat (string)
        /// <summary>
        /// Same AddOwner-and-forward pattern, for the format string applied to the header.
        /// </summary>
        public static readonly DependencyProperty HeaderStringFormatProperty = System.Windows.Controls.HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(TileView), new FrameworkPropertyMetadata(null, (d, e) => ((TileView)d).OnHeaderStringFormatChanged((string)e.OldValue, (string)e.NewValue)));

        public string HeaderStringFormat
        {
            get { return (string)GetValue(HeaderStringFormatProperty); }
            set { SetValue(HeaderStringFormatProperty, value); }
        }

        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }
        #endregion HeaderStringFormat (string)

        #region Footer (object)
        /// <summary>
        /// Unlike Header, this is taken from the ContentControl of this control's own namespace,
        /// which takes precedence over the System.Windows.Controls import. The callback sets
        /// HasFooter before calling OnFooterChanged, mirroring the Header handling.
        /// </summary>
        public static readonly DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(TileView), new FrameworkPropertyMetadata(null, (d, e) =>
        {
            var c = (TileView)d;
            c.SetValue(HasFooterPropertyKey, e.NewValue != null);
            c.OnFooterChanged(e.OldValue, e.NewValue);
        }));

        public object Footer
        {
            get { return GetValue(FooterProperty); }
            set { SetValue(FooterProperty, value); }
        }

        /// <summary>
        /// Mirrors OnHeaderChanged: the old footer leaves the logical tree and the new one joins
        /// it. LogicalChildren then reports it after the header.
        /// </summary>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            RemoveLogicalChild(oldFooter);
            AddLogicalChild(newFooter);
        }
        #endregion Footer (object)

        #region HasFooter (bool)
        /// <summary>
        /// Read-only mirror of Footer != null, written only from the Footer callback.
        /// </summary>
        private static readonly DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(TileView), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;
        public bool HasFooter
        {
            get { return (bool)GetValue(HasFooterProperty); }
            private set { SetValue(HasFooterPropertyKey, value); }
        }
        #endregion HasFooter (bool)

        #region FooterTemplate (DataTemplate)
        /// <summary>
        /// Shares the footer template property through AddOwner and passes old and new values to
        /// the empty virtual hook below. The selector and string-format properties that follow work
        /// the same way.
        /// </summary>
        public static readonly DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(TileView), new FrameworkPropertyMetadata(null, (d, e) => ((TileView)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue)));

        public DataTemplate FooterTemplate
        {
            get { return (DataTemplate)GetValue(FooterTemplateProperty); }
            set { SetValue(FooterTemplateProperty, value); }
        }

        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }
        #endregion FooterTemplate (DataTemplate)

        #region FooterTemplateSelector (DataTemplateSelector)
        public static readonly DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(TileView), new FrameworkPropertyMetadata(null, (d, e) => ((TileView)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue)));

        public DataTemplateSelector FooterTemplateSelector
        {
            get { return (DataTemplateSelector)GetValue(FooterTemplateSelectorProperty); }
            set { SetValue(FooterTemplateSelectorProperty, value); }
        }

        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }
        #endregion FooterTemplateSelector (DataTemplateSelector)

        #region FooterStringFormat (string)
        public static readonly DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(TileView), new FrameworkPropertyMetadata(null, (d, e) => ((TileView)d).OnFooterStringFormatChanged((string)e.OldValue, (string)e.NewValue)));

        public string FooterStringFormat
        {
            get { return (string)GetValue(FooterStringFormatProperty); }
            set { SetValue(FooterStringFormatProperty, value); }
        }

        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }
        #endregion FooterStringFormat (string)


        public TileView()
        {

        }

        /// <summary>
        /// Runs once, before the first TileView is created or any of its static members is used, so
        /// the style key, the Padding metadata and the converter registration are all in place for
        /// every instance.
        /// </summary>
        static TileView()
        {
            // Without this override the control would look up the ListBox theme style instead of a
            // style keyed by TileView.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TileView), new FrameworkPropertyMetadata(typeof(TileView)));
            // Gives TileView its own Padding default of zero and hooks Padding changes to
            // UpdateGuidelines, so guideline positions follow the padding without any layout pass.
            PaddingProperty.OverrideMetadata(typeof(TileView), new FrameworkPropertyMetadata(new Thickness(), (d, e) => ((TileView)d).UpdateGuidelines()));
            // Pairs the framework's own Thickness type with ThicknessTypeConverter through the
            // project's registration helper, done here so it happens before any TileView is used.
            ixdeMex.Framework.WPF.Converters.TypeConverterInitializer.Register<ixdeMex.Framework.Core.Data.Thickness, ixdeMex.Framework.WPF.Converters.ThicknessTypeConverter>();
        }

        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();
        }

        /// <summary>
        /// Items that are already TileViewItem objects are used directly as their own containers;
        /// every other item gets a new container from GetContainerForItemOverride.
        /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is TileViewItem;
        }

        /// <summary>
        /// Together with the check above, this means every container this control prepares or
        /// clears is a TileViewItem.
        /// </summary>
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new TileViewItem();
        }

        /// <summary>
        /// The cast cannot fail for containers made by this control, because both routes above
        /// yield a TileViewItem; the base call still applies the usual ListBox item setup first.
        /// </summary>
        protected override void PrepareContainerForItemOverride(DependencyObject element, object item)
        {
            base.PrepareContainerForItemOverride(element, item);
            var c = (TileViewItem)element;
        }

        /// <summary>
        /// Same cast invariant as in PrepareContainerForItemOverride; the base call performs the
        /// standard ListBox cleanup when the container is released.
        /// </summary>
        protected override void ClearContainerForItemOverride(DependencyObject element, object item)
        {
            base.ClearContainerForItemOverride(element, item);
            var c = (TileViewItem)element;
        }

        /// <summary>
        /// Converts a point in pixels into grid coordinates returned as a Point whose X is the
        /// column and Y is the row, both whole numbers.
        /// </summary>
        public Point GetPosition(Point pos)
        {
            // One pitch is used for both axes, so cells are square: a cell's size plus one gap.
            var columnWidth = GridSize + GridSpacing;
            var column = Math.Floor(pos.X / columnWidth);
            // Rows use the same pitch as columns; GridHeight and GridWidth play no part, so a
            // point at Y = 106 with the defaults falls exactly on row 2.
            var row = Math.Floor(pos.Y / columnWidth);

            // The result is clamped at zero on each axis, so (120, 60) yields (2, 1), and
            // negative input clamps to 0. A pitch of zero would divide by zero and give
            // infinity or NaN; Math.Max passes NaN through, so callers get NaN back for a 0/0
            // point.
            column = Math.Max(0, column);
            row = Math.Max(0, row);

            return new Point(column, row);
        }

        /// <summary>
        /// Recomputes all eight read-only guideline properties together, whether the trigger was
        /// ShowGuidelines or Padding. It runs only from those two callbacks, never at construction.
        /// </summary>
        private void UpdateGuidelines()
        {
            // A side shows its guideline only when ShowGuidelines is true and that side's padding
            // is at least 1. For example, Padding.Left = 0.5 keeps the left guideline collapsed
            // even when guidelines are on.
            LeftGuidelineVisibility = ShowGuidelines && Padding.Left >= 1 ? Visibility.Visible : Visibility.Collapsed;
            TopGuidelineVisibility = ShowGuidelines && Padding.Top >= 1 ? Visibility.Visible : Visibility.Collapsed;
            RightGuidelineVisibility = ShowGuidelines && Padding.Right >= 1 ? Visibility.Visible : Visibility.Collapsed;
            BottomGuidelineVisibility = ShowGuidelines && Padding.Bottom >= 1 ? Visibility.Visible : Visibility.Collapsed;

            // Each margin sits one unit less than its padding side: Padding.Left = 10 gives a left
            // margin of 9. These are recomputed even when a line is collapsed, so zero padding
            // yields a margin of -1 on that side.
            LeftGuidelinePosition = new Thickness((Padding.Left) - 1, 0, 0, 0);
            TopGuidelinePosition = new Thickness(0, (Padding.Top) - 1, 0, 0);
            RightGuidelinePosition = new Thickness(0, 0, (Padding.Right) - 1, 0);
            BottomGuidelinePosition = new Thickness(0, 0, 0, (Padding.Bottom) - 1);
        }

    }
}
