using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Represents a control that inherits from the HeaderedContentControl and provides a footer, similar to the GroupBox.
    /// </summary>
    public class GroupBox : System.Windows.Controls.GroupBox
    {
        /// <summary>
        /// Identifies the Footer dependency property.
        /// </summary>
        public static DependencyProperty FooterProperty = ContentControl.FooterProperty.AddOwner(typeof(GroupBox), new FrameworkPropertyMetadata(null, OnFooterChanged));

        /// <summary>
        /// Identifies the HasFooter dependency property.
        /// </summary>
        private static DependencyPropertyKey HasFooterPropertyKey = DependencyProperty.RegisterReadOnly("HasFooter", typeof(bool), typeof(GroupBox), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the HasFooter dependency property.
        /// </summary>
        public static DependencyProperty HasFooterProperty = HasFooterPropertyKey.DependencyProperty;

        /// <summary>
        /// Identifies the FooterTemplate dependency property.
        /// </summary>
        public static DependencyProperty FooterTemplateProperty = ContentControl.FooterTemplateProperty.AddOwner(typeof(GroupBox), new FrameworkPropertyMetadata(null, OnFooterTemplateChanged));

        /// <summary>
        /// Identifies the FooterTemplateSelector dependency property.
        /// </summary>
        public static DependencyProperty FooterTemplateSelectorProperty = ContentControl.FooterTemplateSelectorProperty.AddOwner(typeof(GroupBox), new FrameworkPropertyMetadata(null, OnFooterTemplateSelectorChanged));

        /// <summary>
        /// Identifies the FooterStringFormat dependency property.
        /// </summary>
        public static DependencyProperty FooterStringFormatProperty = ContentControl.FooterStringFormatProperty.AddOwner(typeof(GroupBox), new FrameworkPropertyMetadata(null, OnFooterStringFormatChanged));

        /// <summary>
        /// Identifies the ShowChildValidationErrors dependency property.
        /// </summary>
        public static DependencyProperty ShowChildValidationErrorsProperty = DependencyProperty.Register("ShowChildValidationErrors", typeof(bool), typeof(GroupBox), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the HasChildValidationErrors dependency property.
        /// </summary>
        private static DependencyPropertyKey HasChildValidationErrorsPropertyKey = DependencyProperty.RegisterReadOnly("HasChildValidationErrors", typeof(bool), typeof(GroupBox), new FrameworkPropertyMetadata(false));

        /// <summary>
        /// Identifies the HasChildValidationErrors dependency property.
        /// </summary>
        public static DependencyProperty HasChildValidationErrorsProperty = HasChildValidationErrorsPropertyKey.DependencyProperty;

        /// <summary>
        /// Identifies the ChildValidationErrorContent dependency property.
        /// </summary>
        private static DependencyPropertyKey ChildValidationErrorContentPropertyKey = DependencyProperty.RegisterReadOnly("ChildValidationErrorContent", typeof(object), typeof(GroupBox), new FrameworkPropertyMetadata(default(PropertyChangedCallback)));

        /// <summary>
        /// Identifies the ChildValidationErrorContent dependency property.
        /// </summary>
        public static DependencyProperty ChildValidationErrorContentProperty = ChildValidationErrorContentPropertyKey.DependencyProperty;

        /// <summary>
        /// Initializes static members of the GroupBox class.
        /// </summary>
        static GroupBox()
        {
            // Points the default style lookup at this type, so a theme style keyed on this
            // GroupBox applies instead of the base GroupBox style; without it the footer template
            // is never picked up.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(GroupBox), new FrameworkPropertyMetadata(typeof(GroupBox)));
        }

        /// <summary>
        /// Initializes a new instance of the GroupBox class.
        /// </summary>
        public GroupBox()
        {
            // The handler is attached for every instance, but it does nothing unless
            // ShowChildValidationErrors is true, so errors raised while that flag is false are
            // never reflected.
            AddHandler(Validation.ErrorEvent, new EventHandler<ValidationErrorEventArgs>(OnValidationError));
        }

        /// <summary>
        /// Gets an enumerator to the element's logical children which enumerates the Header, the Content and the Footer.
        /// </summary>
        protected override IEnumerator LogicalChildren
        {
            get
            {
                {
                    // Header, content and footer are yielded only when non-null, so an empty box
                    // enumerates no logical children at all.
                    if (Header != null)
                    {
                        yield return Header;
                    }

                    if (Content != null)
                    {
                        yield return Content;
                    }

                    // The footer is added here because the base enumerator knows only header and
                    // content; leaving it out would hide the footer from logical-tree walks such
                    // as the validation check below.
                    if (Footer != null)
                    {
                        yield return Footer;
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the footer for the content control.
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
        /// Gets a value that indicates whether the element has a footer.
        /// </summary>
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
        /// Gets or sets the <see cref="System.Windows.DataTemplate"/> used to display the footer of the content control.
        /// </summary>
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

        /// <summary>
        /// Gets or sets a template selector that provides custom logic for choosing the footer content template.
        /// </summary>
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

        /// <summary>
        /// Gets or sets a composite string that specifies how to format the <see cref="Footer"/> property if it is displayed as a string.
        /// </summary>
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

        /// <summary>
        /// Gets or sets a value indicating whether the GroupBox will display validation errors from its children.
        /// </summary>
        public bool ShowChildValidationErrors
        {
            get
            {
                return Conversions.ToBoolean(GetValue(ShowChildValidationErrorsProperty));
            }

            set
            {
                SetValue(ShowChildValidationErrorsProperty, value);
            }
        }

        /// <summary>
        /// Gets a value indicating whether or not this GroupBox currently has children with validation errors.
        /// </summary>
        public bool HasChildValidationErrors
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasChildValidationErrorsProperty));
            }

            set
            {
                SetValue(HasChildValidationErrorsPropertyKey, value);
            }
        }

        /// <summary>
        /// Gets the ErrorContent of the first child validation error found.
        /// </summary>
        public object ChildValidationErrorContent
        {
            get
            {
                return GetValue(ChildValidationErrorContentProperty);
            }

            set
            {
                SetValue(ChildValidationErrorContentPropertyKey, RuntimeHelpers.GetObjectValue(value));
            }
        }

        /// <summary>
        /// Called when the Footer property changes; updates HasFooter and the logical children.
        /// </summary>
        /// <param name="d">The element to initialize or refresh.</param>
        /// <param name="e">Information that is used to initialize the element to the new value.</param>
        private static void OnFooterChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            var gb = (GroupBox)d;
            // HasFooter follows only nullness, so a footer of an empty string still counts as
            // present.
            gb.SetValue(HasFooterPropertyKey, e.NewValue != null);
            gb.OnFooterChanged(RuntimeHelpers.GetObjectValue(e.OldValue), RuntimeHelpers.GetObjectValue(e.NewValue));
        }

        /// <summary>
        /// Updates the logical children of the element to reflect the defined footer.
        /// </summary>
        /// <param name="oldFooter">The old footer.</param>
        /// <param name="newFooter">The new footer.</param>
        protected virtual void OnFooterChanged(object oldFooter, object newFooter)
        {
            // Removing before adding keeps the footer as exactly one logical child when it is
            // replaced; the old footer must leave the tree before a new parent could claim it.
            RemoveLogicalChild(RuntimeHelpers.GetObjectValue(oldFooter));
            AddLogicalChild(RuntimeHelpers.GetObjectValue(newFooter));
        }

        /// <summary>
        /// Called when the FooterTemplate property changes.
        /// </summary>
        /// <param name="d">The element to initialize or refresh.</param>
        /// <param name="e">Information that is used to initialize the element to the new value.</param>
        private static void OnFooterTemplateChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((GroupBox)d).OnFooterTemplateChanged((DataTemplate)e.OldValue, (DataTemplate)e.NewValue);
        }

        /// <summary>
        /// Called when the FooterTemplate property changes.
        /// </summary>
        /// <param name="oldFooterTemplate">The previous footer template.</param>
        /// <param name="newFooterTemplate">The current footer template.</param>
        protected virtual void OnFooterTemplateChanged(DataTemplate oldFooterTemplate, DataTemplate newFooterTemplate)
        {
        }

        /// <summary>
        /// Called when the FooterTemplateSelector property changes.
        /// </summary>
        /// <param name="d">The element to initialize or refresh.</param>
        /// <param name="e">Information that is used to initialize the element to the new value.</param>
        private static void OnFooterTemplateSelectorChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((GroupBox)d).OnFooterTemplateSelectorChanged((DataTemplateSelector)e.OldValue, (DataTemplateSelector)e.NewValue);
        }

        /// <summary>
        /// Called when the FooterTemplateSelector property changes.
        /// </summary>
        /// <param name="oldFooterTemplateSelector">The old footer template selector.</param>
        /// <param name="newFooterTemplateSelector">The new footer template selector.</param>
        protected virtual void OnFooterTemplateSelectorChanged(DataTemplateSelector oldFooterTemplateSelector, DataTemplateSelector newFooterTemplateSelector)
        {
        }

        /// <summary>
        /// Called when the FooterStringFormat property changes.
        /// </summary>
        /// <param name="d">The element whose footer format changed.</param>
        /// <param name="e">Information about the old and new values.</param>
        private static void OnFooterStringFormatChanged(DependencyObject d, DependencyPropertyChangedEventArgs e)
        {
            ((GroupBox)d).OnFooterStringFormatChanged(Conversions.ToString(e.OldValue), Conversions.ToString(e.NewValue));
        }

        /// <summary>
        /// Called when the FooterStringFormat property changes.
        /// </summary>
        /// <param name="oldFooterStringFormat">The old value object of the DependencyPropertyChangedEventArgs</param>
        /// <param name="newFooterStringFormat">The new value object of the DependencyPropertyChangedEventArgs</param>
        protected virtual void OnFooterStringFormatChanged(string oldFooterStringFormat, string newFooterStringFormat)
        {
        }

        /// <summary>
        /// When there are validation errors on a child element, show a summary of the validation message in the group box.
        /// </summary>
        /// <param name="sender">The target of the validation error event.</param>
        /// <param name="e">The routed event, which identifies this handler as the handler for a validation error.</param>
        private void OnValidationError(object sender, ValidationErrorEventArgs e)
        {
            if (ShowChildValidationErrors)
            {
                switch (e.Action)
                {
                    // An added error is shown at once and replaces the shown content, so the
                    // summary always carries the most recent error rather than the first one.
                    case var @case when @case == ValidationErrorEventAction.Added:
                        {
                            HasChildValidationErrors = true;
                            ChildValidationErrorContent = RuntimeHelpers.GetObjectValue(e.Error.ErrorContent);
                            break;
                        }

                    // A removed error may not be the only one, so the state is recomputed from the
                    // whole tree, not simply cleared.
                    default:
                        {
                            // The recount is queued at DataBind priority so it runs after bindings
                            // have settled; checking at once could still see the error that is
                            // being removed.
                            Dispatcher.BeginInvoke(new Action(() => UpdateChildValidationErrors()), System.Windows.Threading.DispatcherPriority.DataBind);
                            break;
                        }
                }
            }
        }

        /// <summary>
        /// Updates the child validation error state from the logical tree.
        /// </summary>
        private void UpdateChildValidationErrors()
        {
            // The content is cleared only when no errors remain; while other errors persist it
            // keeps the last shown message, even if that error was the one just removed.
            HasChildValidationErrors = !ControlValidation.LogicalTreeIsValid(this);
            if (!HasChildValidationErrors)
            {
                ChildValidationErrorContent = null;
            }
        }
    }
}
