/*
 * A WPF slider that keeps a second value, FinalValue, which follows Value only when the thumb is
 * not being dragged, so bound listeners see one committed value per drag instead of every step.
 * OnThumbDragStarted sets _IsDragging to stop OnValueChanged from copying Value, and
 * OnThumbDragCompleted clears it and commits once. A FinalValue set from outside is pushed into
 * Value, and _IsUpdatingFinalValue stops that push from echoing back during a commit. Header,
 * Footer and Addon objects become logical children, each with a read-only Has flag that its change
 * callback keeps in sync, and the LogicalChildren override reports them.
 */
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;
namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Extends the framework slider, so Minimum, Maximum, Value coercion and the thumb drag
    /// overrides come from the base class.
    /// </summary>
    public class Slider : global::System.Windows.Controls.Slider
    {
        /// <summary>
        /// Bubbling routed events owned by this class; the drag overrides below re-raise the
        /// thumb's drag arguments under these identities, so handlers can attach to the slider or
        /// any ancestor.
        /// </summary>
        public static readonly RoutedEvent ThumbDragStartedEvent = EventManager.RegisterRoutedEvent("ThumbDragStarted", RoutingStrategy.Bubble, typeof(DragStartedEventHandler), typeof(Slider));
        public static readonly RoutedEvent ThumbDragCompletedEvent = EventManager.RegisterRoutedEvent("ThumbDragCompleted", RoutingStrategy.Bubble, typeof(DragCompletedEventHandler), typeof(Slider));

        public event DragStartedEventHandler ThumbDragStarted
        {
            add
            {
                AddHandler(ThumbDragStartedEvent, value);
            }
            remove
            {
                RemoveHandler(ThumbDragStartedEvent, value);
            }
        }

        /// <summary>
        /// Routes the given arguments unchanged, so they must already carry their RoutedEvent;
        /// RaiseEvent does not choose one from this method's name.
        /// </summary>
        private void raise_ThumbDragStarted(object sender, RoutedEventArgs e)
        {
            RaiseEvent(e);
        }

        public event DragCompletedEventHandler ThumbDragCompleted
        {
            add
            {
                AddHandler(ThumbDragCompletedEvent, value);
            }
            remove
            {
                RemoveHandler(ThumbDragCompletedEvent, value);
            }
        }

        /// <summary>
        /// Same as raise_ThumbDragStarted: the arguments route under whatever RoutedEvent they
        /// already hold.
        /// </summary>
        private void raise_ThumbDragCompleted(object sender, RoutedEventArgs e)
        {
            RaiseEvent(e);
        }

        /// <summary>
        /// True from OnThumbDragStarted until OnThumbDragCompleted; while set, OnValueChanged
        /// leaves FinalValue alone so it keeps its pre-drag value.
        /// </summary>
        private bool _IsDragging;
        /// <summary>
        /// True only inside UpdateFinalValue, so that the FinalValue change callback does not write
        /// the value straight back into Value.
        /// </summary>
        private bool _IsUpdatingFinalValue;

        // Using a DependencyProperty as the backing store for SliderBackground.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty SliderBackgroundProperty = DependencyProperty.Register("SliderBackground", typeof(Brush), typeof(Slider), new FrameworkPropertyMetadata(null));

        // Using a DependencyProperty as the backing store for FinalValue.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty FinalValueProperty = DependencyProperty.Register("FinalValue", typeof(double), typeof(Slider), new FrameworkPropertyMetadata((double)(0d), delegate (DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnFinalValueChanged(Conversions.ToDouble(e.OldValue), Conversions.ToDouble(e.NewValue));
        })
        {
            // Without an explicit Mode, a binding on FinalValue writes each committed value back
            // to its source.
            BindsTwoWayByDefault = true
        });

        // Using a DependencyProperty as the backing store for ShowValue.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty ShowValueProperty = DependencyProperty.Register("ShowValue", typeof(bool), typeof(Slider), new PropertyMetadata(false));

        // Using a DependencyProperty as the backing store for ValueLabel.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty ValueLabelProperty = DependencyProperty.Register("ValueLabel", typeof(string), typeof(Slider), new PropertyMetadata(null));

        // Using a DependencyProperty as the backing store for DragTemplate.  This enables animation, styling, binding, etc...
        public static readonly DependencyProperty DragTemplateProperty = DependencyProperty.Register("DragTemplate", typeof(DataTemplate), typeof(Slider), new PropertyMetadata(null));
        public Slider() : base()
        {
        }
        /// <summary>
        /// Makes WPF look up the theme style keyed by this type instead of the base slider's style,
        /// so the template that shows the header, footer and addon slots is applied.
        /// </summary>
        static Slider()
        {
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Slider), new FrameworkPropertyMetadata(typeof(Slider)));
        }
        /// <summary>
        /// Header, Footer and Addon are attached with AddLogicalChild in their change callbacks;
        /// listing them here as well lets logical tree walks such as LogicalTreeHelper.GetChildren
        /// find them. They come first, then whatever the base class reports.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            get
            {
                // Null slots are skipped, so the enumeration never yields null.
                if (Header != null)
                {
                    yield return Header;
                }
                if (Footer != null)
                {
                    yield return Footer;
                }
                if (Addon != null)
                {
                    yield return Addon;
                }
                // The base enumerator can be null, so it is checked before it is walked.
                IEnumerator baseChildren = base.LogicalChildren;
                if (baseChildren != null)
                {
                    while (baseChildren.MoveNext())
                    {
                        yield return baseChildren.Current;
                    }
                }
            }
        }

        public Brush SliderBackground
        {
            get
            {
                return (Brush)GetValue(SliderBackgroundProperty);
            }
            set
            {
                SetValue(SliderBackgroundProperty, value);
            }
        }

        /// <summary>
        /// Example: with Value at 10, dragging the thumb to 40 passes Value through many steps
        /// while FinalValue stays 10; when the drag completes, FinalValue becomes 40 in a single
        /// change.
        /// </summary>
        public double FinalValue
        {
            get
            {
                return Conversions.ToDouble(GetValue(FinalValueProperty));
            }

            set
            {
                SetValue(FinalValueProperty, value);
            }
        }

        /// <summary>
        /// Runs for every change to FinalValue. Outside a commit, the new value goes into Value,
        /// where the base class may coerce it. Example: Minimum 0, Maximum 100, Value 50,
        /// FinalValue set to 150: Value is coerced to 100, OnValueChanged commits, and FinalValue
        /// becomes 100. If Value was already 100, Value does not change and FinalValue keeps 150.
        /// </summary>
        private void OnFinalValueChanged(double oldValue, double newValue)
        {
            if (!_IsUpdatingFinalValue)
            {
                Value = newValue;
            }
        }

        /// <summary>
        /// Has no change callback; setting it has an effect only through whatever binds to it.
        /// </summary>
        public bool ShowValue
        {
            get
            {
                return Conversions.ToBoolean(GetValue(ShowValueProperty));
            }
            set
            {
                SetValue(ShowValueProperty, value);
            }
        }

        public string ValueLabel
        {
            get
            {
                return Conversions.ToString(GetValue(ValueLabelProperty));
            }
            set
            {
                SetValue(ValueLabelProperty, value);
            }
        }

        /// <summary>
        /// Stored only, like ShowValue and ValueLabel; no logic in this class reads it.
        /// </summary>
        public DataTemplate DragTemplate
        {
            get
            {
                return (DataTemplate)GetValue(DragTemplateProperty);
            }
            set
            {
                SetValue(DragTemplateProperty, value);
            }
        }

        /// <summary>
        /// AddOwner reuses HeaderedContentControl's Header registration, so it is the same property
        /// identity in XAML and styles. The new metadata adds the callback that maintains HasHeader
        /// and the logical tree.
        /// </summary>
        public static DependencyProperty HeaderProperty = System.Windows.Controls.HeaderedContentControl.HeaderProperty.AddOwner(typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnHeaderChanged)));

        public object Header
        {
            get
            {
                return GetValue(HeaderProperty);
            }
            set
            {
                SetValue(HeaderProperty, value);
            }
        }

        /// <summary>
        /// HasHeader is updated before the virtual hook runs, so an override already sees the new
        /// flag. Any non-null value, including an empty string, counts as a header.
        /// </summary>
        private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Slider ctl = (Slider)d;
            ctl.SetValue(HasHeaderPropertyKey, e.NewValue != null);
            ctl.OnHeaderChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Moves the logical parent link from the old header to the new one; both calls do nothing
        /// for null. An override that skips base leaves the old header attached and the new one
        /// unparented.
        /// </summary>
        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            RemoveLogicalChild(oldHeader);
            AddLogicalChild(newHeader);
        }

        /// <summary>
        /// The key stays private, so only OnHeaderChanged can set HasHeader; outside code can read
        /// the public HasHeaderProperty, for example in triggers, but cannot write it.
        /// </summary>
        private static DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly("HasHeader", typeof(bool), typeof(Slider), new FrameworkPropertyMetadata(false));

        public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;

        public bool HasHeader
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasHeaderProperty));
            }
            private set
            {
                SetValue(HasHeaderPropertyKey, value);
            }
        }

        /// <summary>
        /// Shares HeaderedContentControl's registration; its callback only forwards to an empty
        /// virtual hook for subclasses.
        /// </summary>
        public static DependencyProperty HeaderTemplateProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnHeaderTemplateChanged)));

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

        /// <summary>
        /// Casts the old and new values to DataTemplate; the property's type is DataTemplate, so
        /// the casts match what it can hold.
        /// </summary>
        private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
        {
        }

        /// <summary>
        /// Same pattern as HeaderTemplate: a shared registration whose callback forwards to an
        /// empty virtual hook.
        /// </summary>
        public static DependencyProperty HeaderTemplateSelectorProperty = System.Windows.Controls.HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnHeaderTemplateSelectorChanged)));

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

        private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnHeaderTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnHeaderTemplateSelectorChanged(DataTemplateSelector oldHeaderTemplateSelector, DataTemplateSelector newHeaderTemplateSelector)
        {
        }

        /// <summary>
        /// Same pattern again. The string conversion in the getter and the callback turns the
        /// stored object into a string.
        /// </summary>
        public static DependencyProperty HeaderStringFormatProperty = System.Windows.Controls.HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnHeaderStringFormatChanged)));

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

        private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnHeaderStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }

        /// <summary>
        /// Takes the footer registration from ContentControl's FooterProperty by AddOwner and adds
        /// a callback that mirrors the header handling.
        /// </summary>
        public static DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnFooterChanged)));

        public object Footer
        {
            get
            {
                return GetValue(FooterProperty);
            }
            set
            {
                SetValue(FooterProperty, value);
            }
        }

        /// <summary>
        /// As for the header: HasFooter is set before the hook runs, and it is true for any
        /// non-null footer.
        /// </summary>
        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Slider ctl = (Slider)d;
            ctl.SetValue(HasFooterPropertyKey, e.NewValue != null);
            ctl.OnFooterChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Reparents the footer exactly as OnHeaderChanged does the header; overrides should call
        /// base to keep the logical tree right.
        /// </summary>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            this.RemoveLogicalChild(oldFooter);
            this.AddLogicalChild(newFooter);
        }

        /// <summary>
        /// A private key, so HasFooter is written only from OnFooterChanged.
        /// </summary>
        private static DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(Slider), new FrameworkPropertyMetadata(false));

        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

        public bool HasFooter
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasFooterProperty));
            }

            private set
            {
                SetValue(HasFooterPropertyKey, value);
            }
        }

        /// <summary>
        /// Footer template, template selector and string format follow the header trio: each
        /// callback only forwards to an empty virtual hook.
        /// </summary>
        public static DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnFooterTemplateChanged)));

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

        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        public static DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnFooterTemplateSelectorChanged)));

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

        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

        public static DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnFooterStringFormatChanged)));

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

        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }
        /// <summary>
        /// Unlike Header and Footer, Addon is registered fresh on this class rather than borrowed
        /// with AddOwner, but it has the same callback structure.
        /// </summary>
        public static DependencyProperty AddonProperty = DependencyProperty.Register("Addon", typeof(object), typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnAddonChanged)));

        public object Addon
        {
            get
            {
                return GetValue(AddonProperty);
            }
            set
            {
                SetValue(AddonProperty, value);
            }
        }

        /// <summary>
        /// Sets HasAddon from null or non-null before calling the overridable hook, in the same
        /// order as Header and Footer.
        /// </summary>
        private static void OnAddonChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            Slider ctl = (Slider)d;
            ctl.SetValue(HasAddonPropertyKey, e.NewValue != null);
            ctl.OnAddonChanged(e.OldValue, e.NewValue);
        }

        /// <summary>
        /// Keeps the addon in the logical tree so LogicalChildren and inherited lookups reach it.
        /// </summary>
        protected virtual void OnAddonChanged(object oldAddon, object newAddon)
        {
            this.RemoveLogicalChild(oldAddon);
            this.AddLogicalChild(newAddon);
        }

        /// <summary>
        /// A private key, so HasAddon changes only through OnAddonChanged.
        /// </summary>
        private static DependencyPropertyKey HasAddonPropertyKey = DependencyProperty.RegisterReadOnly("HasAddon", typeof(bool), typeof(Slider), new FrameworkPropertyMetadata(false));

        public static DependencyProperty HasAddonProperty = HasAddonPropertyKey.DependencyProperty;

        public bool HasAddon
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasAddonProperty));
            }

            private set
            {
                SetValue(HasAddonPropertyKey, value);
            }
        }

        /// <summary>
        /// The addon template, selector and string format are also registered fresh, and each
        /// callback forwards to an empty virtual hook.
        /// </summary>
        public static DependencyProperty AddonTemplateProperty = DependencyProperty.Register("AddonTemplate", typeof(DataTemplate), typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnAddonTemplateChanged)));

        public DataTemplate AddonTemplate
        {
            get
            {
                return (DataTemplate)GetValue(AddonTemplateProperty);
            }
            set
            {
                SetValue(AddonTemplateProperty, value);
            }
        }

        private static void OnAddonTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnAddonTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        protected virtual void OnAddonTemplateChanged(DataTemplate oldAddonTemplate, DataTemplate newAddonTemplate)
        {
        }

        public static DependencyProperty AddonTemplateSelectorProperty = DependencyProperty.Register("AddonTemplateSelector", typeof(DataTemplateSelector), typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnAddonTemplateSelectorChanged)));

        public DataTemplateSelector AddonTemplateSelector
        {
            get
            {
                return (DataTemplateSelector)GetValue(AddonTemplateSelectorProperty);
            }
            set
            {
                SetValue(AddonTemplateSelectorProperty, value);
            }
        }

        private static void OnAddonTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnAddonTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        protected virtual void OnAddonTemplateSelectorChanged(DataTemplateSelector oldAddonTemplateSelector, DataTemplateSelector newAddonTemplateSelector)
        {
        }

        public static DependencyProperty AddonStringFormatProperty = DependencyProperty.Register("AddonStringFormat", typeof(string), typeof(Slider), new FrameworkPropertyMetadata(null, new PropertyChangedCallback(OnAddonStringFormatChanged)));

        public string AddonStringFormat
        {
            get
            {
                return Conversions.ToString(GetValue(AddonStringFormatProperty));
            }
            set
            {
                SetValue(AddonStringFormatProperty, value);
            }
        }

        private static void OnAddonStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((Slider)d).OnAddonStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        protected virtual void OnAddonStringFormatChanged(string oldAddonStringFormat, string newAddonStringFormat)
        {
        }

        /// <summary>
        /// The flag is set before base runs, so no Value change caused by the drag reaches
        /// FinalValue. The same arguments object then gets this class's RoutedEvent and is raised
        /// from the slider.
        /// </summary>
        protected override void OnThumbDragStarted(DragStartedEventArgs e)
        {
            _IsDragging = true;
            base.OnThumbDragStarted(e);
            e.RoutedEvent = ThumbDragStartedEvent;
            RaiseEvent(e);
        }

        /// <summary>
        /// Base runs first, then the flag is cleared and FinalValue is committed explicitly,
        /// because no further Value change comes once the drag ends. Committing before the event is
        /// raised means ThumbDragCompleted handlers already see the final FinalValue.
        /// </summary>
        protected override void OnThumbDragCompleted(DragCompletedEventArgs e)
        {
            base.OnThumbDragCompleted(e);
            _IsDragging = false;
            UpdateFinalValue();
            e.RoutedEvent = ThumbDragCompletedEvent;
            RaiseEvent(e);
        }

        /// <summary>
        /// Base runs first, so ValueChanged handlers fire before FinalValue moves. Changes outside
        /// a drag, such as keyboard steps, track clicks, bindings on Value or a FinalValue push,
        /// are committed at once.
        /// </summary>
        protected override void OnValueChanged(double oldValue, double newValue)
        {
            base.OnValueChanged(oldValue, newValue);
            if (!_IsDragging)
            {
                UpdateFinalValue();
            }
        }

        /// <summary>
        /// The flag brackets the assignment so OnFinalValueChanged skips writing Value back. If
        /// FinalValue already equals Value, the dependency property system reports no change and
        /// the callback does not run. Example: FinalValue pushed to 30 sets Value to 30,
        /// OnValueChanged calls this method, and FinalValue = 30 changes nothing.
        /// </summary>
        private void UpdateFinalValue()
        {
            _IsUpdatingFinalValue = true;
            FinalValue = Value;
            _IsUpdatingFinalValue = false;
        }
    }
}
