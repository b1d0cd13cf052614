using System;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Threading;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Represents a content control with a card-style visual presentation, supporting optional header padding and
    /// validation error tracking for child elements.
    /// </summary>
    /// <remarks>CardView extends HeaderedContentControl to provide additional functionality tailored
    /// for card-based layouts in WPF applications. It exposes properties for configuring header padding and for
    /// monitoring validation errors in contained controls, making it suitable for forms or data entry scenarios where
    /// validation feedback is required. The control can optionally track validation errors from child elements and
    /// updates its state based on changes in child control validity.</remarks>
    public class CardView : HeaderedContentControl
    {

        static CardView()
        {
            // Every property is registered in this static constructor, so the fields start null
            // until it runs; each type argument must match the wrapper's cast or GetValue will
            // fail.
            HeaderPaddingProperty = DependencyProperty.Register("HeaderPadding", typeof(Thickness), typeof(CardView), new PropertyMetadata(new Thickness()));
            ShowChildValidationErrorsProperty = DependencyProperty.Register("ShowChildValidationErrors", typeof(bool), typeof(CardView), new FrameworkPropertyMetadata(false));
            // The flag is read-only to outside code: only a holder of this key can set it, so
            // bindings and styles may read it but never write it.
            HasChildValidationErrorsPropertyKey = DependencyProperty.RegisterReadOnly("HasChildValidationErrors", typeof(bool), typeof(CardView), new FrameworkPropertyMetadata(false));
            HasChildValidationErrorsProperty = HasChildValidationErrorsPropertyKey.DependencyProperty;
            // Without this override the control would take the HeaderedContentControl template
            // instead of the CardView style from the theme.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(CardView), new FrameworkPropertyMetadata(typeof(CardView)));
        }

        /// <summary>
        /// Initializes a new instance of the CardView class and subscribes to validation error notifications.
        /// </summary>
        /// <remarks>This constructor sets up the CardView to monitor and respond to validation errors
        /// within its child controls by handling the Validation.Error event.</remarks>
        public CardView() : base()
        {
            // Validation.Error bubbles, so one handler here sees errors raised by any descendant,
            // but only from bindings with NotifyOnValidationError set.
            AddHandler(Validation.ErrorEvent, new EventHandler<ValidationErrorEventArgs>(OnValidationError));
        }

        /// <summary>
        /// Gets or sets the thickness of the padding applied around the header content area.
        /// </summary>
        public Thickness HeaderPadding
        {
            get
            {
                return (Thickness)GetValue(HeaderPaddingProperty);
            }
            set
            {
                SetValue(HeaderPaddingProperty, value);
            }
        }

        public static readonly DependencyProperty HeaderPaddingProperty;

        public static DependencyProperty ShowChildValidationErrorsProperty;

        private static DependencyPropertyKey HasChildValidationErrorsPropertyKey;
        public static DependencyProperty HasChildValidationErrorsProperty;

        /// <summary>
        /// Gets or sets a value indicating whether validation errors from the child control should be displayed.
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
        /// Gets or sets a value indicating whether validation errors from child controls are present.
        /// </summary>
        public bool HasChildValidationErrors
        {
            get
            {
                return Conversions.ToBoolean(GetValue(HasChildValidationErrorsProperty));
            }
            // The setter passes the private key, so it works from inside this class, while a
            // binding or setter that goes through the public property identifier is refused.
            set
            {
                SetValue(HasChildValidationErrorsPropertyKey, value);
            }
        }

        /// <summary>
        /// Handles the event that occurs when a validation error is added or removed from a control within the card.
        /// </summary>
        /// <remarks>If the ShowChildValidationErrors property is set to true, this handler updates the
        /// HasChildValidationErrors property based on whether any controls contain validation errors.</remarks>
        /// <param name="sender">The source of the validation error event, typically a control within the card.</param>
        /// <param name="e">Information about the validation error, including the action taken and the error details.</param>
        private void OnValidationError(object sender, ValidationErrorEventArgs e)
        {
            // When tracking is off the flag is left as it stands, so switching tracking off does
            // not clear an error already shown.
            if (ShowChildValidationErrors)
            {
                // One added error is enough to mark the card invalid, so no tree walk is needed on
                // this path.
                if (e.Action == ValidationErrorEventAction.Added)
                {
                    HasChildValidationErrors = true;
                }
                else
                {
                    // A removal does not mean the card is now valid, since other fields may still
                    // hold errors, so the whole logical tree is rechecked. That check is deferred
                    // to DataBind priority so it runs after the pending binding updates have
                    // settled.
                    Dispatcher.BeginInvoke(new Action(() =>
                    {
                        HasChildValidationErrors = !ControlValidation.LogicalTreeIsValid(this);
                    }), DispatcherPriority.DataBind);
                }
            }
        }
    }
}
