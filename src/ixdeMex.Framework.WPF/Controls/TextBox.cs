/*
 * Extends the WPF TextBox with a read-only "safe edit" state, select-all on focus, header and
 * footer content, a corner radius, and properties for a watermark and clear button that a style
 * can bind. The constructor binds two shared routed commands on each instance: one empties Text
 * and the other starts an editing session. UpdateSafeEditMode derives IsSafeEditMode from HasText,
 * UseSafeEditMode and a private editing flag. Focus changes, the commands and text changes each
 * set one of these inputs, so the order in which they run decides the result. Header and Footer
 * values are also attached as logical children and listed first by LogicalChildren.
 */
using System.Collections;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using System.Windows.Markup;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    public class TextBox : System.Windows.Controls.TextBox
    {
        #region STATIC

        /// <summary>
        /// Runs once for the type, before the first instance is created.
        /// </summary>
        static TextBox()
        {
            //This OverrideMetadata call tells the system that this element wants to provide a style that is different than its base class.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TextBox), new FrameworkPropertyMetadata(typeof(TextBox)));
        }

        #endregion STATIC

        #region COMMANDS
        /// <summary>
        /// These command objects are shared by every instance, while each instance adds its own
        /// handlers in the constructor. The command is therefore handled by whichever TextBox it is
        /// routed to.
        /// </summary>
        public static readonly ICommand ClearText = new System.Windows.Input.RoutedCommand();
        /// <summary>
        /// Handled by EnterEditMode_Executed, which does nothing unless UseSafeEditMode is true.
        /// </summary>
        public static readonly ICommand EnterEditMode = new System.Windows.Input.RoutedCommand();
        #endregion Commands

        #region CONSTRUCTOR
        /// <summary>
        /// Without these per-instance bindings, the shared commands would find no handler on this
        /// control.
        /// </summary>
        public TextBox()
        {
            //Create a new command binding that executes the ClearText_Executed routed event
            CommandBinding ClearCommandBinding = new System.Windows.Input.CommandBinding(ClearText, ClearText_Executed);
            //Add the binding to the controls command binding collection.
            CommandBindings.Add(ClearCommandBinding);

            // Binding for EnterEditMode, added the same way as the ClearText one.
            CommandBinding EditModeCommandBinding = new System.Windows.Input.CommandBinding(EnterEditMode, EnterEditMode_Executed);
            CommandBindings.Add(EditModeCommandBinding);
        }

        #endregion CONSTRUCTOR

        // Private Field
        private bool _IsEditingSafeMode = false;

        /// <summary>
        /// Read-only view of the private editing flag for subclasses. OnGotFocus sets it when the
        /// box is empty, and EnterEditMode_Executed sets it when UseSafeEditMode is on. OnLostFocus
        /// clears it in every case.
        /// </summary>
        protected bool IsEditingSafeMode => _IsEditingSafeMode;

        #region Presently Used
        /// <summary>
        /// Gets an enumerator for the logical child elements of the TextBox.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            // Header and Footer come first, then the base TextBox's own logical children; a null
            // Header or Footer is skipped.
            get
            {
                if (Header != null)
                    yield return Header;
                if (Footer != null)
                    yield return Footer;
                IEnumerator BaseChildren = base.LogicalChildren;
                // With no base enumerator, only Header and Footer are yielded.
                if (BaseChildren != null)
                {
                    while (BaseChildren.MoveNext())
                        yield return BaseChildren.Current;
                }
            }
        }
        #endregion

        #region Watermark DependencyProperty

        /// <summary>
        /// Defaults to false. When true, OnGotFocus selects all text, and
        /// OnPreviewMouseLeftButtonDown takes over the click that gives focus so that the selection
        /// survives it.
        /// </summary>
        public static readonly DependencyProperty SelectAllOnGotFocusProperty = DependencyProperty.Register(nameof(SelectAllOnGotFocus), typeof(bool), typeof(TextBox), new PropertyMetadata(false));
        public bool SelectAllOnGotFocus
        {
            get => (bool)GetValue(SelectAllOnGotFocusProperty);
            set => SetValue(SelectAllOnGotFocusProperty, value);
        }

        /// <summary>
        /// Typed as object so any content can serve as the watermark; the code here only stores it.
        /// </summary>
        public static readonly DependencyProperty WatermarkProperty = DependencyProperty.Register(nameof(Watermark), typeof(object), typeof(TextBox), new UIPropertyMetadata(null));
        //Property to hold the text that will be displayed in the textbox when its empty.
        public object Watermark
        {
            get => GetValue(WatermarkProperty);
            set => SetValue(WatermarkProperty, value);
        }

        public static readonly DependencyProperty WatermarkTemplateProperty = DependencyProperty.Register(nameof(WatermarkTemplate), typeof(DataTemplate), typeof(TextBox), new UIPropertyMetadata(null));
        //Property for the Watermark Content template
        public DataTemplate WatermarkTemplate
        {
            get => (DataTemplate)GetValue(WatermarkTemplateProperty);
            set => SetValue(WatermarkTemplateProperty, value);
        }

        /// <summary>
        /// Only stored here. The ClearText command clears the text whether or not this is true.
        /// </summary>
        public static readonly DependencyProperty DisplayClearButtonProperty = DependencyProperty.Register(nameof(DisplayClearButton), typeof(bool), typeof(TextBox), new PropertyMetadata(false));
        //Property to Enable/Disable the Clear button
        public bool DisplayClearButton
        {
            get => (bool)GetValue(DisplayClearButtonProperty);
            set => SetValue(DisplayClearButtonProperty, value);
        }

        /// <summary>
        /// Outside code can only read this, because the key is private and the setter protected. It
        /// starts false, and OnTextChanged sets it to whether Text is non-empty, so it changes only
        /// on a text change.
        /// </summary>
        private static readonly DependencyPropertyKey HasTextPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasText), typeof(bool), typeof(TextBox), new PropertyMetadata(false));
        public static readonly DependencyProperty HasTextProperty = HasTextPropertyKey.DependencyProperty;
        public bool HasText
        {
            get => (bool)GetValue(HasTextProperty);
            protected set => SetValue(HasTextPropertyKey, value);
        }
        #endregion Watermark DependencyProperty

        #region EditMode DependencyProperty

        /// <summary>
        /// A change recomputes IsSafeEditMode at once through OnUseSafeEditModeChanged. Turning it
        /// off makes IsSafeEditMode false. Turning it on with text present and no editing session
        /// makes it true.
        /// </summary>
        public static readonly DependencyProperty UseSafeEditModeProperty = DependencyProperty.Register(nameof(UseSafeEditMode), typeof(bool), typeof(TextBox), new PropertyMetadata(false, OnUseSafeEditModeChanged));
        public bool UseSafeEditMode
        {
            get => (bool)GetValue(UseSafeEditModeProperty);
            set => SetValue(UseSafeEditModeProperty, value);
        }
        static void OnUseSafeEditModeChanged(System.Windows.DependencyObject d, System.Windows.DependencyPropertyChangedEventArgs e) => ((TextBox)d).UpdateSafeEditMode();

        /// <summary>
        /// True only when text is present, UseSafeEditMode is on and no editing session is active.
        /// Example: with Text "abc", UseSafeEditMode true and the flag false, it is true; after
        /// EnterEditMode it is false until focus is lost.
        /// </summary>
        private static readonly DependencyPropertyKey IsSafeEditModePropertyKey = DependencyProperty.RegisterReadOnly(nameof(IsSafeEditMode), typeof(bool), typeof(TextBox), new PropertyMetadata(false));
        public static readonly DependencyProperty IsSafeEditModeProperty = IsSafeEditModePropertyKey.DependencyProperty;
        public bool IsSafeEditMode
        {
            get => (bool)GetValue(IsSafeEditModeProperty);
            protected set => SetValue(IsSafeEditModePropertyKey, value);
        }

        #endregion EditMode DependencyProperty

        #region New Header Dependency Properties
        #region Header
        /// <summary>
        /// Reuses HeaderedContentControl's Header property through AddOwner, adding a callback that
        /// keeps HasHeader and the logical tree in step with the value.
        /// </summary>
        public static DependencyProperty HeaderProperty = HeaderedContentControl.HeaderProperty.AddOwner(typeof(TextBox), new FrameworkPropertyMetadata(null,
            new PropertyChangedCallback(OnHeaderChanged)));
        public object Header { get => GetValue(HeaderProperty); set => SetValue(HeaderProperty, value); }

        private static void OnHeaderChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var TextBoxControl = (TextBox)d;

            // Written through the private key before the virtual hook runs, so an override already
            // sees the new HasHeader value.
            TextBoxControl.SetValue(HasHeaderPropertyKey, e.NewValue != null);

            TextBoxControl.OnHeaderChanged(e.OldValue, e.NewValue);
        }
        /// <summary>
        /// Detaches the old header and attaches the new one as a logical child, so that resource
        /// and inherited-property lookups inside header content go through this control.
        /// </summary>
        protected virtual void OnHeaderChanged(object oldHeader, object newHeader)
        {
            RemoveLogicalChild(oldHeader);
            AddLogicalChild(newHeader);
        }
        #endregion Header

        #region HasHeader
        /// <summary>
        /// Set only by OnHeaderChanged; it is true while Header is non-null.
        /// </summary>
        private static DependencyPropertyKey HasHeaderPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasHeader), typeof(bool), typeof(TextBox), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasHeaderProperty = HasHeaderPropertyKey.DependencyProperty;
        public bool HasHeader { get => (bool)GetValue(HasHeaderProperty); private set => SetValue(HasHeaderPropertyKey, value); }
        #endregion HasHeader

        #region HeaderTemplate
        public static DependencyProperty HeaderTemplateProperty = HeaderedContentControl.HeaderTemplateProperty.AddOwner(typeof(TextBox), new FrameworkPropertyMetadata(null,
            new PropertyChangedCallback(OnHeaderTemplateChanged)));
        public DataTemplate HeaderTemplate { get => (DataTemplate)GetValue(HeaderTemplateProperty); set => SetValue(HeaderTemplateProperty, value); }
        private static void OnHeaderTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) => ((TextBox)d).OnHeaderTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        /// <summary>
        /// Empty hook for subclasses; nothing in this class reacts to a header template change.
        /// </summary>
        protected virtual void OnHeaderTemplateChanged(DataTemplate oldHeaderTemplate, DataTemplate newHeaderTemplate)
        {
        }
        #endregion HeaderTemplate

        #region HeaderTemplateSelector
        public static DependencyProperty HeaderTemplateSelectorProperty = HeaderedContentControl.HeaderTemplateSelectorProperty.AddOwner(typeof(TextBox), new FrameworkPropertyMetadata(null,
            new PropertyChangedCallback(OnHeaderTemplateSelectorChanged)));
        public System.Windows.Controls.DataTemplateSelector HeaderTemplateSelector { get => (System.Windows.Controls.DataTemplateSelector)GetValue(HeaderTemplateSelectorProperty); set => SetValue(HeaderTemplateSelectorProperty, value); }
        private static void OnHeaderTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) => ((TextBox)d).OnHeaderTemplateSelectorChanged((System.Windows.Controls.DataTemplateSelector)e.OldValue, (System.Windows.Controls.DataTemplateSelector)e.NewValue);
        /// <summary>
        /// Empty hook for subclasses, called whenever HeaderTemplateSelector changes.
        /// </summary>
        protected virtual void OnHeaderTemplateSelectorChanged(System.Windows.Controls.DataTemplateSelector oldHeaderTemplateSelector, System.Windows.Controls.DataTemplateSelector newHeaderTemplateSelector)
        {
        }
        #endregion HeaderTemplateSelector

        #region HeaderStringFormat
        public static DependencyProperty HeaderStringFormatProperty = HeaderedContentControl.HeaderStringFormatProperty.AddOwner(typeof(TextBox), new FrameworkPropertyMetadata(null,
            new PropertyChangedCallback(OnHeaderStringFormatChanged)));
        public string HeaderStringFormat { get => (string)GetValue(HeaderStringFormatProperty); set => SetValue(HeaderStringFormatProperty, value); }
        private static void OnHeaderStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) => ((TextBox)d).OnHeaderStringFormatChanged((string)e.OldValue, (string)e.NewValue);
        /// <summary>
        /// Empty hook for subclasses, called whenever HeaderStringFormat changes.
        /// </summary>
        protected virtual void OnHeaderStringFormatChanged(string oldHeaderStringFormat, string newHeaderStringFormat)
        {
        }
        #endregion HeaderStringFormat
        #endregion New Header Dependency Properties

        #region New Footer Dependency Properties
        #region Footer
        /// <summary>
        /// Takes the Footer property from ContentControl through AddOwner. Like Header, it updates
        /// HasFooter and the logical tree when it changes.
        /// </summary>
        public static DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(TextBox), new FrameworkPropertyMetadata(null,
            new PropertyChangedCallback(OnFooterChanged)));
        public object Footer { get => GetValue(FooterProperty); set => SetValue(FooterProperty, value); }

        #region Property OnChanged Method

        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var TextBoxControl = (TextBox)d;

            // Set before the virtual hook, so an override sees the new HasFooter value.
            TextBoxControl.SetValue(HasFooterPropertyKey, e.NewValue != null);

            TextBoxControl.OnFooterChanged(e.OldValue, e.NewValue);
        }
        /// <summary>
        /// Same logical-child swap as OnHeaderChanged, applied to the footer.
        /// </summary>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            RemoveLogicalChild(oldFooter);
            AddLogicalChild(newFooter);
        }
        #endregion PropertyChanged
        #endregion Footer

        #region HasFooter
        /// <summary>
        /// Set only by OnFooterChanged; it is true while Footer is non-null.
        /// </summary>
        private static DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly(nameof(HasFooter), typeof(bool), typeof(TextBox), new FrameworkPropertyMetadata(false));
        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;
        public bool HasFooter { get => (bool)GetValue(HasFooterProperty); private set => SetValue(HasFooterPropertyKey, value); }
        #endregion HasFooter

        #region FooterTemplate
        public static DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(TextBox), new FrameworkPropertyMetadata(null,
            new PropertyChangedCallback(OnFooterTemplateChanged)));
        public DataTemplate FooterTemplate { get => (DataTemplate)GetValue(FooterTemplateProperty); set => SetValue(FooterTemplateProperty, value); }
        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) => ((TextBox)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        /// <summary>
        /// Empty hook for subclasses; the footer template is only stored.
        /// </summary>
        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }
        #endregion FooterTemplate

        #region FooterTemplateSelector
        public static DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(TextBox), new FrameworkPropertyMetadata(null,
            new PropertyChangedCallback(OnFooterTemplateSelectorChanged)));
        public System.Windows.Controls.DataTemplateSelector FooterTemplateSelector { get => (System.Windows.Controls.DataTemplateSelector)GetValue(FooterTemplateSelectorProperty); set => SetValue(FooterTemplateSelectorProperty, value); }
        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) => ((TextBox)d).OnFooterTemplateSelectorChanged((System.Windows.Controls.DataTemplateSelector)e.OldValue, (System.Windows.Controls.DataTemplateSelector)e.NewValue);
        protected virtual void OnFooterTemplateSelectorChanged(System.Windows.Controls.DataTemplateSelector oldFooterTemplateSelector, System.Windows.Controls.DataTemplateSelector newFooterTemplateSelector)
        {
        }
        #endregion FooterTemplateSelector

        #region FooterStringFormat
        public static DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(TextBox), new FrameworkPropertyMetadata(null,
            new PropertyChangedCallback(OnFooterStringFormatChanged)));
        public string FooterStringFormat { get => (string)GetValue(FooterStringFormatProperty); set => SetValue(FooterStringFormatProperty, value); }
        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e) => ((TextBox)d).OnFooterStringFormatChanged((string)e.OldValue, (string)e.NewValue);
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }
        #endregion FooterStringFormat
        #endregion New Footer Dependency Properties

        #region Corner Radius Dependency
        /// <summary>
        /// Added without new metadata, so it keeps the default value and options registered on
        /// Border; nothing in this class reads it.
        /// </summary>
        public static readonly DependencyProperty CornerRadiusProperty = System.Windows.Controls.Border.CornerRadiusProperty.AddOwner(typeof(TextBox));
        public CornerRadius CornerRadius { get => (CornerRadius)GetValue(CornerRadiusProperty); set => SetValue(CornerRadiusProperty, value); }
        #endregion Corner Radius Dependency

        #region Overriden Methods

        protected override void OnGotFocus(RoutedEventArgs e)
        {
            base.OnGotFocus(e);
            // Runs after the base handling, each time the control gains focus.
            if (SelectAllOnGotFocus)
                SelectAll();

            // An empty box opens an editing session on focus. Only the flag changes here, and
            // IsSafeEditMode is recomputed later. Example: typing the first character sets HasText
            // to true, but the flag is true, so IsSafeEditMode stays false while the box keeps
            // focus.
            if (HasText == false)
                _IsEditingSafeMode = true;
        }
        /// <summary>
        /// Losing focus always ends the editing session. When safe-edit mode is used and text is
        /// present, ResetSafeEditMode then sets IsSafeEditMode back to true.
        /// </summary>
        protected override void OnLostFocus(RoutedEventArgs e)
        {
            base.OnLostFocus(e);
            // When UseSafeEditMode is off, IsSafeEditMode is already false, so clearing the flag
            // needs no recompute.
            if (UseSafeEditMode == true)
                ResetSafeEditMode();
            else
                _IsEditingSafeMode = false;
        }

        protected override void OnPreviewMouseLeftButtonDown(MouseButtonEventArgs e)
        {
            // Applies only to the click that brings focus, and not when the click lands inside a
            // button in the template.
            if (IsKeyboardFocused == false && SelectAllOnGotFocus == true && !IsButtonSource(e.OriginalSource))
            {
                // Marking the press handled keeps the TextBox's own click handling from placing
                // the caret. That handling would replace the selection SelectAll makes in
                // OnGotFocus.
                e.Handled = true;
                // Focusing explicitly is needed because the handled press no longer gives the
                // control focus.
                Focus();
            }

            base.OnPreviewMouseLeftButtonDown(e);
        }
        /// <summary>
        /// Walks the visual parents upward from the clicked element, stopping at the first
        /// ButtonBase or at this control. It returns true only if the walk stopped on a ButtonBase.
        /// Example: a click on a clear button inside the template reaches that button first and
        /// returns true, so the click goes to the button. A click on the text area reaches this
        /// control and returns false.
        /// </summary>
        private bool IsButtonSource(object source)
        {
            var VisualSource = source as DependencyObject;
            // Sources that are not DependencyObjects are never treated as buttons.
            if (VisualSource == null)
                return false;

            DependencyObject Parent = System.Windows.Media.VisualTreeHelper.GetParent(VisualSource);
            while (Parent != null)
            {
                if (Parent is ButtonBase)
                    break;

                // Stopping here means buttons that contain this control do not count.
                if (Parent == this)
                    break;

                Parent = System.Windows.Media.VisualTreeHelper.GetParent(Parent);
            }

            return Parent is ButtonBase;
        }

        protected override void OnTextChanged(TextChangedEventArgs e)
        {
            base.OnTextChanged(e);

            //Check if the text has a value.
            HasText = !string.IsNullOrEmpty(Text);
            // Must follow the HasText update, because UpdateSafeEditMode reads HasText.
            UpdateSafeEditMode();
        }
        #endregion Overriden Methods

        #region Command Handlers
        /// <summary>
        /// When text was present, setting Text raises TextChanged, which sets HasText to false and
        /// so sets IsSafeEditMode to false.
        /// </summary>
        protected void ClearText_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Clearing the text.
            Text = null;
        }

        protected void EnterEditMode_Executed(object sender, ExecutedRoutedEventArgs e)
        {
            // Ignored when safe edit mode is not in use, so the flag stays unchanged.
            if (UseSafeEditMode == true)
            {
                _IsEditingSafeMode = true;
                // With the flag set, this makes IsSafeEditMode false until OnLostFocus resets the
                // flag.
                UpdateSafeEditMode();
            }
        }
        #endregion Command Handlers

        /// <summary>
        /// Example: HasText true, UseSafeEditMode true and the flag false gives true. Any one of
        /// them flipping gives false. Subclasses may override it to add conditions.
        /// </summary>
        protected virtual void UpdateSafeEditMode() => IsSafeEditMode = HasText == true && UseSafeEditMode == true && IsEditingSafeMode == false;

        /// <summary>
        /// Called from OnLostFocus when safe edit mode is in use. With text present, the recompute
        /// makes IsSafeEditMode true again; with no text, it stays false.
        /// </summary>
        private void ResetSafeEditMode()
        {
            _IsEditingSafeMode = false;
            UpdateSafeEditMode();
        }
    }
}
