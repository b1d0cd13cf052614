using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Controls.Primitives;
using System.Windows.Input;
using Microsoft.VisualBasic.CompilerServices;
using Automation = System.Windows.Automation;
using Controls = System.Windows.Controls;


namespace ixdeMex.Framework.WPF.Controls {

    /// <inheritdoc/>
    /// <summary>
    /// A calendar control based on the implementation of the WPF calendar builtin but with enhanced features.
    /// </summary>
    public class Calendar : System.Windows.Controls.Calendar {

        /// <summary>
        /// <see cref="DisplayInactiveDates"/>
        /// </summary>
        public static readonly DependencyProperty DisplayInactiveDatesProperty;

        /// <summary>
        /// <see cref="NavButtonsDisplay"/>
        /// </summary>
        public static readonly DependencyProperty NavButtonsDisplayProperty;

        /// <summary>
        /// Initializes a new instance of the <see cref="Calendar"/> class.
        /// </summary>
        public Calendar() { }

        /// <summary>
        /// Inactive dates are shown by default and both back and forward buttons by default; the
        /// template is looked up under this type's key.
        /// </summary>
        static Calendar() {
            DisplayInactiveDatesProperty = DependencyProperty.Register("DisplayInactiveDates", typeof(bool), typeof(Calendar), new FrameworkPropertyMetadata(true));
            NavButtonsDisplayProperty = DependencyProperty.Register("NavButtonsDisplay", typeof(CalendarNavButtonsDisplay), typeof(Calendar), new FrameworkPropertyMetadata(CalendarNavButtonsDisplay.BackForward));
            DefaultStyleKeyProperty.OverrideMetadata(typeof(Calendar), new FrameworkPropertyMetadata(typeof(Calendar)));
        }

        /// <summary>
        /// Gets or sets value indicationg that inactive dates will be displayed.
        /// </summary>
        public bool DisplayInactiveDates {
            get { return Conversions.ToBoolean(GetValue(DisplayInactiveDatesProperty)); }
            set { SetValue(DisplayInactiveDatesProperty, value); }
        }

        /// <summary>
        /// Gets or sets a value indicating which of the navigation buttons are visible.
        /// </summary>
        public CalendarNavButtonsDisplay NavButtonsDisplay {
            get { return (CalendarNavButtonsDisplay)GetValue(NavButtonsDisplayProperty); }
            set { SetValue(NavButtonsDisplayProperty, value); }
        }

        /// <inheritdoc/>
        protected override Automation.Peers.AutomationPeer OnCreateAutomationPeer() {
            // Returning null gives this calendar no automation peer, so UI automation does not
            // expose the base calendar peer for it.
            return null;
        }

        /// <inheritdoc/>
        protected override void OnPreviewMouseUp(MouseButtonEventArgs e) {
            // The base handler runs first, then a left mouse-up is re-raised on a calendar item
            // that still holds the mouse capture.
            base.OnPreviewMouseUp(e);
            if (Mouse.Captured is CalendarItem calendarItem) {
                // The new event keeps the original source, so handlers on the item see the element
                // that was actually under the mouse; timestamp is zero.
                calendarItem.RaiseEvent(new MouseButtonEventArgs(Mouse.PrimaryDevice, 0, MouseButton.Left) {
                    RoutedEvent = System.Windows.Controls.Calendar.MouseUpEvent,
                    Source = e.OriginalSource
                });
            }
        }

    }

}
