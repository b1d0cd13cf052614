/*
 * Extends the WPF ComboBox with several additions: a header and footer around the input, a header
 * and footer inside the drop-down, watermarks, an input add-on, icon and border styling, grouping
 * and sorting paths, a Clear command, and a command that runs when the drop-down closes. Most
 * members are dependency properties with plain CLR wrappers. The four content slots Header,
 * Footer, DropDownHeader and DropDownFooter each have a change callback that sets a read-only Has
 * flag and moves the old and new values out of and into the logical tree. LogicalChildren then
 * reports those slots ahead of the base children. Grouping and default sort are handed to
 * ItemsControlHelper when their paths change and again whenever ItemsSource is replaced. Commands
 * are wired two ways: Clear through a class binding registered once in the static constructor, and
 * CloseDropDown through a binding that each instance adds in its constructor.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Automation.Peers;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;
using static Microsoft.VisualBasic.CompilerServices.Conversions;
using static Microsoft.VisualBasic.CompilerServices.Operators;
using ixdeMex.Framework.WPF.Controls.Helpers;
using ixdeMex.Framework.WPF.Interactivity;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Items that are not already ComboBoxItem objects are wrapped in new ComboBoxItem containers,
    /// and the extra content slots take part in the logical tree alongside the base children.
    /// </summary>
    public class ComboBox : System.Windows.Controls.ComboBox
    {
        #region " Constructors "

        /// <summary>
        /// Runs once per type, before any instance exists, so the style key override and the Clear
        /// class binding apply to every ComboBox created afterwards.
        /// </summary>
        static ComboBox()
        {
            // Points the default style key at this type so the theme style keyed by this ComboBox
            // is used. Without it the key inherited from the base ComboBox would pick the stock
            // style, and none of the extra properties would be templated.
            FrameworkElement.DefaultStyleKeyProperty.OverrideMetadata(typeof(ComboBox), new FrameworkPropertyMetadata(typeof(ComboBox)));
            // A class binding covers every instance, so ClearCommand raised from an element inside
            // any ComboBox reaches that instance's OnCanExecuteClear and OnExecutedClear. The
            // lambdas cast the sender back to ComboBox because the binding itself is shared and
            // static.
            CommandManager.RegisterClassCommandBinding(typeof(ComboBox), new CommandBinding(ClearCommand, (s, e) => ((ComboBox)s).OnExecutedClear(e), (s, e) => ((ComboBox)s).OnCanExecuteClear(e)));
        }

        /// <summary>Initializes a new instance of the <see cref="ComboBox" /> class.</summary>
        /// <QualityBand>Preview</QualityBand>
        public ComboBox()
        {
            // CloseDropDown is bound per instance rather than per class. An element inside this
            // control that executes it routes up to this binding, which closes the drop-down.
            CommandBindings.Add(new CommandBinding(CloseDropDown, CloseDropDown_Executed));
        }

        #endregion

        #region " System.Windows.Control.ComboBox "

        #region " Overrides LogicalChildren "

        /// <summary>
        /// Reports the four extra content slots first and then whatever the base ComboBox reports.
        /// The result is enumerated lazily each time WPF walks the logical tree, so it always
        /// reflects the current property values.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            get
            {
                // Header, Footer, DropDownHeader and DropDownFooter are attached with
                // AddLogicalChild by their change callbacks, so they also have to be enumerated
                // here for the logical tree to stay consistent. Each slot is skipped while its
                // value is null.
                if (Header != null)
                    yield return Header;
                if (Footer != null)
                    yield return Footer;
                if (DropDownHeader != null)
                    yield return DropDownHeader;
                if (DropDownFooter != null)
                    yield return DropDownFooter;
                // The base children are read through GetBaseLogicalChildren instead of
                // base.LogicalChildren, which keeps the base access out of this iterator body,
                // where C# warns that such access is unverifiable.
                var enumerator = GetBaseLogicalChildren();
                while (enumerator.MoveNext())
                    yield return enumerator.Current;
            }
        }

        #endregion

        #endregion

        #region " Static Fields "

        /// <summary>
        /// Declared as ICommand but created as an unnamed RoutedCommand, so it still routes through
        /// the element tree. Its only handler shown here is the per-instance binding added in the
        /// constructor.
        /// </summary>
        public static readonly ICommand CloseDropDown = new RoutedCommand();

        /// <summary>
        /// Named RoutedCommand owned by this type. The static constructor binds it at class level,
        /// enabled only while an item is selected.
        /// </summary>
        public static readonly RoutedCommand ClearCommand = new RoutedCommand("Clear", typeof(ComboBox));

        /// <summary>
        /// Content shown as the watermark, with WatermarkTemplate as its template. Both default to
        /// null and have no change callback, so they only take effect through the control template.
        /// </summary>
        public static readonly DependencyProperty WatermarkProperty = DependencyProperty.Register("Watermark", typeof(object), typeof(ComboBox), new UIPropertyMetadata(null));

        public static readonly DependencyProperty WatermarkTemplateProperty = DependencyProperty.Register("WatermarkTemplate", typeof(DataTemplate), typeof(ComboBox), new UIPropertyMetadata(null));

        /// <summary>
        /// Extra content attached to the input area. InputAddonTemplate renders it and
        /// InputAddonPosition places it.
        /// </summary>
        public static readonly DependencyProperty InputAddonProperty = DependencyProperty.Register("InputAddon", typeof(object), typeof(ComboBox), new UIPropertyMetadata(null));

        public static readonly DependencyProperty InputAddonTemplateProperty = DependencyProperty.Register("InputAddonTemplate", typeof(DataTemplate), typeof(ComboBox), new UIPropertyMetadata(null));

        /// <summary>
        /// The default of InputAddonPosition.After applies whenever InputAddonPosition is not set.
        /// </summary>
        public static readonly DependencyProperty InputAddonPositionProperty = DependencyProperty.Register("InputAddonPosition", typeof(InputAddonPosition), typeof(ComboBox), new UIPropertyMetadata(InputAddonPosition.After));

        /// <summary>
        /// Changing DefaultGroupStyle calls DefaultGroupStyleUpdated, which passes the new
        /// GroupStyle, possibly null, to ItemsControlHelper.
        /// </summary>
        public static readonly DependencyProperty DefaultGroupStyleProperty = DependencyProperty.Register("DefaultGroupStyle", typeof(GroupStyle), typeof(ComboBox), new FrameworkPropertyMetadata(null, DefaultGroupStyleUpdated));

        /// <summary>
        /// Changing GroupingPath passes the new path to ItemsControlHelper.InitGrouping.
        /// OnItemsSourceChanged passes it again when the source changes.
        /// </summary>
        public static readonly DependencyProperty GroupingPathProperty = DependencyProperty.Register("GroupingPath", typeof(string), typeof(ComboBox), new FrameworkPropertyMetadata(null, GroupingPathUpdated));

        /// <summary>
        /// Same pattern as GroupingPath, but for ItemsControlHelper.InitDefaultSort.
        /// </summary>
        public static readonly DependencyProperty DefaultSortPathProperty = DependencyProperty.Register("DefaultSortPath", typeof(string), typeof(ComboBox), new FrameworkPropertyMetadata(null, DefaultSortPathChanged));

        /// <summary>
        /// Brush and geometry for an icon drawn by the template. IconData has no metadata, so its
        /// default is the framework default of null.
        /// </summary>
        public static readonly DependencyProperty IconFillProperty = DependencyProperty.Register("IconFill", typeof(Brush), typeof(ComboBox), new PropertyMetadata(null));

        public static readonly DependencyProperty IconDataProperty = DependencyProperty.Register("IconData", typeof(Geometry), typeof(ComboBox));

        /// <summary>
        /// IconHeight and IconWidth default to double.NaN, not 0, matching the value WPF uses for
        /// an unset Width or Height.
        /// </summary>
        public static readonly DependencyProperty IconHeightProperty = DependencyProperty.Register("IconHeight", typeof(double), typeof(ComboBox), new PropertyMetadata(double.NaN));

        public static readonly DependencyProperty IconWidthProperty = DependencyProperty.Register("IconWidth", typeof(double), typeof(ComboBox), new PropertyMetadata(double.NaN));

        /// <summary>
        /// IsBusy and DisplayArrow are plain flags defaulting to false, with no callbacks; only the
        /// template reacts to them.
        /// </summary>
        public static readonly DependencyProperty IsBusyProperty = DependencyProperty.Register("IsBusy", typeof(bool), typeof(ComboBox), new PropertyMetadata(false));

        public static readonly DependencyProperty DisplayArrowProperty = DependencyProperty.Register("DisplayArrow", typeof(bool), typeof(ComboBox), new PropertyMetadata(false));

        /// <summary>
        /// Reuses HeaderedContentControl's Header property so the name and type match that control.
        /// The metadata passed here adds this type's own change callback.
        /// </summary>
        public static DependencyProperty HeaderProperty = System.Windows.Controls.HeaderedContentControl.HeaderProperty.AddOwner(typeof(ComboBox), new FrameworkPropertyMetadata(null, OnHeaderChanged));
        /// <summary>
        /// The key is private so only this class can write HasHeader. HasHeaderProperty exposes the
        /// same property for reading, binding and triggers. OnHeaderChanged keeps it equal to
        /// Header being non-null.
        /// </summary>
        private static DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(ComboBox), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;
        /// <summary>
        /// Template, selector and string format are shared with HeaderedContentControl in the same
        /// way. Each callback only forwards to an empty virtual hook.
        /// </summary>
        public static DependencyProperty HeaderTemplateProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(ComboBox), new FrameworkPropertyMetadata(null, OnHeaderTemplateChanged));
        public static DependencyProperty HeaderTemplateSelectorProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(ComboBox), new FrameworkPropertyMetadata(null, OnHeaderTemplateSelectorChanged));
        public static DependencyProperty HeaderStringFormatProperty = System.Windows.Controls.HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(ComboBox), new FrameworkPropertyMetadata(null, OnHeaderStringFormatChanged));
        /// <summary>
        /// Footer is shared with ContentControl.FooterProperty and given its own change callback
        /// here, mirroring Header. The same holds for the three footer properties that follow.
        /// </summary>
        public static DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(ComboBox), new FrameworkPropertyMetadata(null, OnFooterChanged));
        /// <summary>
        /// Written only through this key. OnFooterChanged sets it to true while Footer is non-null.
        /// </summary>
        private static DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(ComboBox), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;
        public static DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(ComboBox), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));
        public static DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(ComboBox), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));
        public static DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(ComboBox), new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));

        /// <summary>
        /// Brush, border thickness and border brush for the drop-down area. None of them has a
        /// callback.
        /// </summary>
        public static readonly DependencyProperty DropDownBackgroundProperty = DependencyProperty.Register("DropDownBackground", typeof(Brush), typeof(ComboBox), new PropertyMetadata(null));

        /// <summary>
        /// The default is a new Thickness(), which has zero on all four sides.
        /// </summary>
        public static readonly DependencyProperty DropDownBorderThicknessProperty = DependencyProperty.Register("DropDownBorderThickness", typeof(Thickness), typeof(ComboBox), new PropertyMetadata(new Thickness()));

        public static readonly DependencyProperty DropDownBorderBrushProperty = DependencyProperty.Register("DropDownBorderBrush", typeof(Brush), typeof(ComboBox), new PropertyMetadata(null));

        /// <summary>
        /// Unlike Header, the drop-down slots are registered fresh on this type rather than added
        /// from another owner. The change callback still follows the same pattern.
        /// </summary>
        public static DependencyProperty DropDownHeaderProperty = DependencyProperty.Register("DropDownHeader", typeof(object), typeof(ComboBox), new FrameworkPropertyMetadata(null, OnDropDownHeaderChanged));
        /// <summary>
        /// Kept in step with DropDownHeader being non-null by OnDropDownHeaderChanged.
        /// </summary>
        private static DependencyPropertyKey HasDropDownHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasDropDownHeader", typeof(bool), typeof(ComboBox), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasDropDownHeaderProperty = HasDropDownHeaderPropertyKey.DependencyProperty;
        public static DependencyProperty DropDownHeaderTemplateProperty = DependencyProperty.Register("DropDownHeaderTemplate", typeof(DataTemplate), typeof(ComboBox), new FrameworkPropertyMetadata(null, OnDropDownHeaderTemplateChanged));
        public static DependencyProperty DropDownHeaderTemplateSelectorProperty = DependencyProperty.Register("DropDownHeaderTemplateSelector", typeof(DataTemplateSelector), typeof(ComboBox), new FrameworkPropertyMetadata(null, OnDropDownHeaderTemplateSelectorChanged));
        public static DependencyProperty DropDownHeaderStringFormatProperty = DependencyProperty.Register("DropDownHeaderStringFormat", typeof(string), typeof(ComboBox), new FrameworkPropertyMetadata(null, OnDropDownHeaderStringFormatChanged));
        public static DependencyProperty DropDownFooterProperty = DependencyProperty.Register("DropDownFooter", typeof(object), typeof(ComboBox), new FrameworkPropertyMetadata(null, OnDropDownFooterChanged));
        /// <summary>
        /// Kept in step with DropDownFooter being non-null by OnDropDownFooterChanged.
        /// </summary>
        private static DependencyPropertyKey HasDropDownFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasDropDownFooter", typeof(bool), typeof(ComboBox), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasDropDownFooterProperty = HasDropDownFooterPropertyKey.DependencyProperty;
        public static DependencyProperty DropDownFooterTemplateProperty = DependencyProperty.Register("DropDownFooterTemplate", typeof(DataTemplate), typeof(ComboBox), new FrameworkPropertyMetadata(null, OnDropDownFooterTemplateChanged));
        public static DependencyProperty DropDownFooterTemplateSelectorProperty = DependencyProperty.Register("DropDownFooterTemplateSelector", typeof(DataTemplateSelector), typeof(ComboBox), new FrameworkPropertyMetadata(null, OnDropDownFooterTemplateSelectorChanged));
        public static DependencyProperty DropDownFooterStringFormatProperty = DependencyProperty.Register("DropDownFooterStringFormat", typeof(string), typeof(ComboBox), new FrameworkPropertyMetadata(null, OnDropDownFooterStringFormatChanged));

        /// <summary>
        /// Watermark content and template used for the drop-down area, separate from Watermark.
        /// </summary>
        public static readonly DependencyProperty DropDownWatermarkProperty = DependencyProperty.Register("DropDownWatermark", typeof(object), typeof(ComboBox), new UIPropertyMetadata(null));

        public static readonly DependencyProperty DropDownWatermarkTemplateProperty = DependencyProperty.Register("DropDownWatermarkTemplate", typeof(DataTemplate), typeof(ComboBox), new UIPropertyMetadata(null));

        /// <summary>
        /// The default is written as 0d because a dependency property's default value must match
        /// its declared type exactly. An int 0 here would make the registration throw.
        /// </summary>
        public static readonly DependencyProperty MinDropDownWidthProperty = DependencyProperty.Register("MinDropDownWidth", typeof(double), typeof(ComboBox), new UIPropertyMetadata(0d));

        /// <summary>
        /// Command run from OnDropDownClosed with ClosedCommandParameter, if it is set and can
        /// execute.
        /// </summary>
        public static readonly DependencyProperty ClosedCommandProperty = DependencyProperty.Register("ClosedCommand", typeof(ICommand), typeof(ComboBox), new FrameworkPropertyMetadata(null));

        public static readonly DependencyProperty ClosedCommandParameterProperty = DependencyProperty.Register("ClosedCommandParameter", typeof(object), typeof(ComboBox), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// HideSelection has no callback here; only the template can act on it.
        /// </summary>
        public static readonly DependencyProperty HideSelectionProperty = DependencyProperty.Register("HideSelection", typeof(bool), typeof(ComboBox), new PropertyMetadata(false));

        /// <summary>
        /// Shares DisplayClearButton with TextBox but overrides the metadata for this type, setting
        /// the default to false.
        /// </summary>
        public static readonly DependencyProperty DisplayClearButtonProperty = TextBox.DisplayClearButtonProperty.AddOwner(typeof(ComboBox), new PropertyMetadata(false));

        public static readonly DependencyProperty ToggleButtonStyleProperty = DependencyProperty.Register("ToggleButtonStyle", typeof(Style), typeof(ComboBox), new FrameworkPropertyMetadata(null));

        /// <summary>
        /// Added from Border without metadata, so this type keeps Border's default and has no
        /// change callback.
        /// </summary>
        public static readonly DependencyProperty CornerRadiusProperty = Border.CornerRadiusProperty.AddOwner(typeof(ComboBox));

        /// <summary>
        /// Defaults to PopupPlacement.BottomLeft. No callback exists, so only the template reads
        /// it.
        /// </summary>
        public static readonly DependencyProperty DropDownPlacementProperty = DependencyProperty.Register("DropDownPlacement", typeof(PopupPlacement), typeof(ComboBox), new FrameworkPropertyMetadata(PopupPlacement.BottomLeft));

        #endregion

        #region " Methods "

        /// <summary>
        /// Forwards the new GroupStyle to ItemsControlHelper. The cast on d relies on the property
        /// being registered for ComboBox only.
        /// </summary>
        private static void DefaultGroupStyleUpdated(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ItemsControlHelper.InitDefaultGroupStyle((ComboBox)d, (GroupStyle)e.NewValue);
        }

        private static void GroupingPathUpdated(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            // Conversions.ToString turns the stored object into the path string before
            // ItemsControlHelper receives it.
            ItemsControlHelper.InitGrouping((ComboBox)d, Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Unlike grouping and sorting, the group style is not reapplied in OnItemsSourceChanged.
        /// </summary>
        private static void DefaultSortPathChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ItemsControlHelper.InitDefaultSort((ComboBox)d, Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Static entry point for Header changes. It updates HasHeader first so that the flag
        /// already matches when the virtual hook runs.
        /// </summary>
        private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = (ComboBox)d;
            // Any non-null header, including an empty string, sets HasHeader to true.
            control.SetValue(HasHeaderPropertyKey, e.NewValue != null);
            control.OnHeaderChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Detaches the previous header from the logical tree before attaching the new one, so an
        /// override that skips the base call also skips this bookkeeping. WPF raises the callback
        /// only when the value actually changed, so old and new differ here.
        /// </summary>
        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldHeader));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newHeader));
        }

        /// <summary>
        /// Forwards to the typed virtual hook. The cast fails if the stored value is not a
        /// DataTemplate.
        /// </summary>
        private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses; nothing in this class depends on it.
        /// </summary>
        protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
        {
        }

        /// <summary>
        /// Forwards the selector change to the typed virtual hook.
        /// </summary>
        private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
        {
        }

        /// <summary>
        /// Both old and new values are converted with Conversions.ToString before reaching the
        /// hook.
        /// </summary>
        private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }

        /// <summary>
        /// Same sequence as the Header callback: HasFooter is set first, then the virtual hook
        /// runs.
        /// </summary>
        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = (ComboBox)d;
            control.SetValue(HasFooterPropertyKey, e.NewValue != null);
            control.OnFooterChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Moves the footer in the logical tree, removing the old value before adding the new one.
        /// </summary>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldFooter));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newFooter));
        }

        /// <summary>
        /// Forwards the footer template change to the typed hook.
        /// </summary>
        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        /// <summary>
        /// Forwards the footer selector change to the typed hook.
        /// </summary>
        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

        /// <summary>
        /// Converts both values to strings for the hook.
        /// </summary>
        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }

        /// <summary>
        /// Sets HasDropDownHeader from the new value and then calls the virtual hook, in the same
        /// order as the Header callback.
        /// </summary>
        private static void OnDropDownHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = (ComboBox)d;
            control.SetValue(HasDropDownHeaderPropertyKey, e.NewValue != null);
            control.OnDropDownHeaderChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Keeps the drop-down header in the logical tree. LogicalChildren reports the same value,
        /// so both must stay in step.
        /// </summary>
        protected virtual void OnDropDownHeaderChanged(object oldHeader, object newHeader)
        {
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldHeader));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newHeader));
        }


        /// <summary>
        /// Forwards the drop-down header template change to the typed hook.
        /// </summary>
        private static void OnDropDownHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnDropDownHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnDropDownHeaderTemplateChanged(DataTemplate oldValue, DataTemplate newValue)
        {
        }

        /// <summary>
        /// Forwards the drop-down header selector change to the typed hook.
        /// </summary>
        private static void OnDropDownHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnDropDownHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnDropDownHeaderTemplateSelectorChanged(DataTemplateSelector oldValue, DataTemplateSelector newValue)
        {
        }

        /// <summary>
        /// Converts both values to strings for the hook.
        /// </summary>
        private static void OnDropDownHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnDropDownHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnDropDownHeaderStringFormatChanged(string oldValue, string newValue)
        {
        }

        /// <summary>
        /// Sets HasDropDownFooter from the new value and then calls the virtual hook.
        /// </summary>
        private static void OnDropDownFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var control = (ComboBox)d;
            control.SetValue(HasDropDownFooterPropertyKey, e.NewValue != null);
            control.OnDropDownFooterChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Removes the old drop-down footer from the logical tree, then adds the new one.
        /// </summary>
        protected virtual void OnDropDownFooterChanged(object oldFooter, object newFooter)
        {
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldFooter));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newFooter));
        }


        /// <summary>
        /// Forwards the drop-down footer template change to the typed hook.
        /// </summary>
        private static void OnDropDownFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnDropDownFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnDropDownFooterTemplateChanged(DataTemplate oldValue, DataTemplate newValue)
        {
        }

        /// <summary>
        /// Forwards the drop-down footer selector change to the typed hook.
        /// </summary>
        private static void OnDropDownFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnDropDownFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnDropDownFooterTemplateSelectorChanged(DataTemplateSelector oldValue, DataTemplateSelector newValue)
        {
        }

        /// <summary>
        /// Converts both values to strings for the hook.
        /// </summary>
        private static void OnDropDownFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((ComboBox)d).OnDropDownFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Empty hook for subclasses.
        /// </summary>
        protected virtual void OnDropDownFooterStringFormatChanged(string oldValue, string newValue)
        {
        }

        /// <summary>
        /// The path callbacks run only when the paths themselves change, so a source assigned after
        /// DefaultSortPath or GroupingPath was set would otherwise miss them. The base handling
        /// runs first so the new source is already in place when sort and then grouping are applied
        /// to it.
        /// </summary>
        protected override void OnItemsSourceChanged(IEnumerable oldValue, IEnumerable newValue)
        {
            base.OnItemsSourceChanged(oldValue, newValue);
            ItemsControlHelper.InitDefaultSort(this, DefaultSortPath);
            ItemsControlHelper.InitGrouping(this, GroupingPath);
        }

        /// <summary>
        /// Handler for the per-instance CloseDropDown binding. It closes the drop-down whether or
        /// not it was open and ignores the command parameter.
        /// </summary>
        protected void CloseDropDown_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            IsDropDownOpen = false;
        }

        /// <summary>
        /// While the drop-down is open, a mouse-up reaching this control is marked handled and the
        /// base override is skipped. Parent handlers that ignore handled events then do not see it.
        /// Once the drop-down is closed, mouse-up goes through the base handling as usual.
        /// </summary>
        protected override void OnMouseUp(MouseButtonEventArgs e)
        {
            if (IsDropDownOpen == true)
            {
                e.Handled = true;
                return;
            }

            base.OnMouseUp(e);
        }

        /// <summary>
        /// The base call raises DropDownClosed first, so event handlers run before ClosedCommand.
        /// The command runs only if it is set and CanExecute returns true, and the same
        /// ClosedCommandParameter is passed to both calls.
        /// </summary>
        protected override void OnDropDownClosed(EventArgs e)
        {
            base.OnDropDownClosed(e);
            if (ClosedCommand != null)
            {
                if (ClosedCommand.CanExecute(RuntimeHelpers.GetObjectValue(ClosedCommandParameter)))
                    ClosedCommand.Execute(RuntimeHelpers.GetObjectValue(ClosedCommandParameter));
            }
        }

        /// <summary>
        /// Enables Clear only while an item is selected. With nothing selected, a source bound to
        /// ClearCommand is disabled.
        /// </summary>
        private void OnCanExecuteClear(CanExecuteRoutedEventArgs e)
        {
            e.CanExecute = SelectedItem != null;
        }

        /// <summary>
        /// Clearing SelectedItem through the base Selector also resets SelectedIndex to -1 and
        /// clears SelectedValue.
        /// </summary>
        private void OnExecutedClear(ExecutedRoutedEventArgs e)
        {
            SelectedItem = null;
        }

        /// <summary>
        /// Wraps each data item in a new ComboBoxItem. IsItemItsOwnContainerOverride checks the
        /// same type, so the two must be changed together.
        /// </summary>
        protected override DependencyObject GetContainerForItemOverride()
        {
            return new ComboBoxItem();
        }

        /// <summary>
        /// Items that already are ComboBoxItem objects are used directly as containers and are not
        /// wrapped again.
        /// </summary>
        protected override bool IsItemItsOwnContainerOverride(object item)
        {
            return item is ComboBoxItem;
        }     

        /// <summary>
        /// Gives the LogicalChildren iterator access to the base enumerator without using base
        /// inside the iterator.
        /// </summary>
        private IEnumerator GetBaseLogicalChildren()
        {
            return base.LogicalChildren;
        }

        #endregion        

        #region " Properties "

        /// <summary>
        /// Watermark content of any type. GetObjectValue in the setter passes reference types
        /// through unchanged and hands boxed value types over as a copy.
        /// </summary>
        public object Watermark
        {
            get
            {
                return GetValue(WatermarkProperty);
            }

            set
            {
                SetValue(WatermarkProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        public DataTemplate WatermarkTemplate
        {
            get
            {
                return (DataTemplate)GetValue(WatermarkTemplateProperty);
            }

            set
            {
                SetValue(WatermarkTemplateProperty, value);
            }
        }

        public object InputAddon
        {
            get
            {
                return GetValue(InputAddonProperty);
            }

            set
            {
                SetValue(InputAddonProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        public DataTemplate InputAddonTemplate
        {
            get
            {
                return (DataTemplate)GetValue(InputAddonTemplateProperty);
            }

            set
            {
                SetValue(InputAddonTemplateProperty, value);
            }
        }

        /// <summary>
        /// Reads and writes the enum stored in InputAddonPositionProperty. The getter casts
        /// directly, since the default is already an InputAddonPosition.
        /// </summary>
        public InputAddonPosition InputAddonPosition
        {
            get
            {
                return (InputAddonPosition)GetValue(InputAddonPositionProperty);
            }

            set
            {
                SetValue(InputAddonPositionProperty, value);
            }
        }

        /// <summary>
        /// Setting this runs DefaultGroupStyleUpdated through the property system, not through code
        /// in the setter.
        /// </summary>
        public GroupStyle DefaultGroupStyle
        {
            get
            {
                return (GroupStyle)GetValue(DefaultGroupStyleProperty);
            }

            set
            {
                SetValue(DefaultGroupStyleProperty, value);
            }
        }

        /// <summary>
        /// Setting this runs GroupingPathUpdated, and the value is reapplied whenever ItemsSource
        /// changes.
        /// </summary>
        public string GroupingPath
        {
            get
            {
                return Conversions.ToString(GetValue(GroupingPathProperty));
            }

            set
            {
                SetValue(GroupingPathProperty, value);
            }
        }

        /// <summary>
        /// Setting this runs DefaultSortPathChanged, and the value is reapplied whenever
        /// ItemsSource changes.
        /// </summary>
        public string DefaultSortPath
        {
            get
            {
                return Conversions.ToString(GetValue(DefaultSortPathProperty));
            }

            set
            {
                SetValue(DefaultSortPathProperty, value);
            }
        }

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

        public double IconHeight
        {
            get
            {
                return ToDouble(GetValue(IconHeightProperty));
            }

            set
            {
                SetValue(IconHeightProperty, value);
            }
        }

        /// <summary>
        /// An unset IconWidth also reads back as NaN.
        /// </summary>
        public double IconWidth
        {
            get
            {
                return ToDouble(GetValue(IconWidthProperty));
            }

            set
            {
                SetValue(IconWidthProperty, value);
            }
        }

        /// <summary>
        /// Reads back false until set. Nothing in this class reacts to it.
        /// </summary>
        public bool IsBusy
        {
            get
            {
                return ToBoolean(GetValue(IsBusyProperty));
            }

            set
            {
                SetValue(IsBusyProperty, value);
            }
        }

        public bool DisplayArrow
        {
            get
            {
                return ToBoolean(GetValue(DisplayArrowProperty));
            }

            set
            {
                SetValue(DisplayArrowProperty, value);
            }
        }

        /// <summary>
        /// Setting Header also updates HasHeader and the logical tree through OnHeaderChanged.
        /// </summary>
        public object Header
        {
            get
            {
                return GetValue(HeaderProperty);
            }

            set
            {
                SetValue(HeaderProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// The setter is private. OnHeaderChanged writes the flag directly through
        /// HasHeaderPropertyKey, so the flag follows Header without going through this setter.
        /// </summary>
        public bool HasHeader
        {
            get
            {
                return ToBoolean(GetValue(HasHeaderProperty));
            }

            private set
            {
                SetValue(HasHeaderPropertyKey, value);
            }
        }

        public DataTemplate HeaderTemplate
        {
            get
            {
                return (DataTemplate)GetValue(HeaderTemplateProperty);
            }

            set
            {
                SetValue(HeaderTemplateProperty, value);
            }
        }

        public DataTemplateSelector HeaderTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty);
            }

            set
            {
                SetValue(HeaderTemplateSelectorProperty, value);
            }
        }

        public string HeaderStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(HeaderStringFormatProperty));
            }

            set
            {
                SetValue(HeaderStringFormatProperty, value);
            }
        }

        /// <summary>
        /// Setting Footer also updates HasFooter and the logical tree through OnFooterChanged.
        /// </summary>
        public object Footer
        {
            get
            {
                return GetValue(FooterProperty);
            }

            set
            {
                SetValue(FooterProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// Read-only from outside. It follows Footer being non-null.
        /// </summary>
        public bool HasFooter
        {
            get
            {
                return ToBoolean(GetValue(HasFooterProperty));
            }

            private set
            {
                SetValue(HasFooterPropertyKey, value);
            }
        }

        public DataTemplate FooterTemplate
        {
            get
            {
                return (DataTemplate)GetValue(FooterTemplateProperty);
            }

            set
            {
                SetValue(FooterTemplateProperty, value);
            }
        }

        public DataTemplateSelector FooterTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(FooterTemplateSelectorProperty);
            }

            set
            {
                SetValue(FooterTemplateSelectorProperty, value);
            }
        }

        public string FooterStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(FooterStringFormatProperty));
            }

            set
            {
                SetValue(FooterStringFormatProperty, value);
            }
        }

        public Brush DropDownBackground
        {
            get
            {
                return (Brush)GetValue(DropDownBackgroundProperty);
            }

            set
            {
                SetValue(DropDownBackgroundProperty, value);
            }
        }

        public Thickness DropDownBorderThickness
        {
            get
            {
                return (Thickness)GetValue(DropDownBorderThicknessProperty);
            }

            set
            {
                SetValue(DropDownBorderThicknessProperty, value);
            }
        }

        public Brush DropDownBorderBrush
        {
            get
            {
                return (Brush)GetValue(DropDownBorderBrushProperty);
            }

            set
            {
                SetValue(DropDownBorderBrushProperty, value);
            }
        }

        /// <summary>
        /// Setting DropDownHeader also updates HasDropDownHeader and the logical tree.
        /// </summary>
        public object DropDownHeader
        {
            get
            {
                return GetValue(DropDownHeaderProperty);
            }

            set
            {
                SetValue(DropDownHeaderProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// Read-only from outside. It follows DropDownHeader being non-null.
        /// </summary>
        public bool HasDropDownHeader
        {
            get
            {
                return ToBoolean(GetValue(HasDropDownHeaderProperty));
            }

            private set
            {
                SetValue(HasDropDownHeaderPropertyKey, value);
            }
        }

        public DataTemplate DropDownHeaderTemplate
        {
            get
            {
                return (DataTemplate)GetValue(DropDownHeaderTemplateProperty);
            }

            set
            {
                SetValue(DropDownHeaderTemplateProperty, value);
            }
        }

        public DataTemplateSelector DropDownHeaderTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(DropDownHeaderTemplateSelectorProperty);
            }

            set
            {
                SetValue(DropDownHeaderTemplateSelectorProperty, value);
            }
        }

        public string DropDownHeaderStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(DropDownHeaderStringFormatProperty));
            }

            set
            {
                SetValue(DropDownHeaderStringFormatProperty, value);
            }
        }

        /// <summary>
        /// Setting DropDownFooter also updates HasDropDownFooter and the logical tree.
        /// </summary>
        public object DropDownFooter
        {
            get
            {
                return GetValue(DropDownFooterProperty);
            }

            set
            {
                SetValue(DropDownFooterProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// Read-only from outside. It follows DropDownFooter being non-null.
        /// </summary>
        public bool HasDropDownFooter
        {
            get
            {
                return ToBoolean(GetValue(HasDropDownFooterProperty));
            }

            private set
            {
                SetValue(HasDropDownFooterPropertyKey, value);
            }
        }

        public DataTemplate DropDownFooterTemplate
        {
            get
            {
                return (DataTemplate)GetValue(DropDownFooterTemplateProperty);
            }

            set
            {
                SetValue(DropDownFooterTemplateProperty, value);
            }
        }

        public DataTemplateSelector DropDownFooterTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(DropDownFooterTemplateSelectorProperty);
            }

            set
            {
                SetValue(DropDownFooterTemplateSelectorProperty, value);
            }
        }

        public string DropDownFooterStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(DropDownFooterStringFormatProperty));
            }

            set
            {
                SetValue(DropDownFooterStringFormatProperty, value);
            }
        }

        public object DropDownWatermark
        {
            get
            {
                return GetValue(DropDownWatermarkProperty);
            }

            set
            {
                SetValue(DropDownWatermarkProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        public DataTemplate DropDownWatermarkTemplate
        {
            get
            {
                return (DataTemplate)GetValue(DropDownWatermarkTemplateProperty);
            }

            set
            {
                SetValue(DropDownWatermarkTemplateProperty, value);
            }
        }

        /// <summary>
        /// Defaults to 0, which places no lower limit on the drop-down width.
        /// </summary>
        public double MinDropDownWidth
        {
            get
            {
                return ToDouble(GetValue(MinDropDownWidthProperty));
            }

            set
            {
                SetValue(MinDropDownWidthProperty, value);
            }
        }

        /// <summary>
        /// Runs when the drop-down closes. Leaving it null skips the command step entirely.
        /// </summary>
        public ICommand ClosedCommand
        {
            get
            {
                return (ICommand)GetValue(ClosedCommandProperty);
            }

            set
            {
                SetValue(ClosedCommandProperty, value);
            }
        }

        /// <summary>
        /// Passed unchanged to both CanExecute and Execute of ClosedCommand.
        /// </summary>
        public object ClosedCommandParameter
        {
            get
            {
                return GetValue(ClosedCommandParameterProperty);
            }

            set
            {
                SetValue(ClosedCommandParameterProperty, RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// Reads back false until set. This class only stores it.
        /// </summary>
        public bool HideSelection
        {
            get
            {
                return ToBoolean(GetValue(HideSelectionProperty));
            }

            set
            {
                SetValue(HideSelectionProperty, value);
            }
        }

        /// <summary>
        /// Defaults to false for this type through the overridden metadata.
        /// </summary>
        public bool DisplayClearButton
        {
            get
            {
                return ToBoolean(GetValue(DisplayClearButtonProperty));
            }

            set
            {
                SetValue(DisplayClearButtonProperty, value);
            }
        }

        public Style ToggleButtonStyle
        {
            get
            {
                return (Style)GetValue(ToggleButtonStyleProperty);
            }

            set
            {
                SetValue(ToggleButtonStyleProperty, value);
            }
        }

        /// <summary>
        /// Stored on this control under Border's CornerRadius property, so it keeps Border's
        /// default when unset.
        /// </summary>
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

        /// <summary>
        /// Reads back PopupPlacement.BottomLeft until set.
        /// </summary>
        public PopupPlacement DropDownPlacement
        {
            get
            {
                return (PopupPlacement)GetValue(DropDownPlacementProperty);
            }

            set
            {
                SetValue(DropDownPlacementProperty, value);
            }
        }

        #endregion
    }
}
