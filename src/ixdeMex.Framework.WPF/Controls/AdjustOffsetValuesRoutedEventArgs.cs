using System.Windows;

namespace ixdeMex.Framework.WPF.Controls
{
	/// <summary>
	/// Provides data for the <see cref="LinearGradientStop.AdjustOffsetValues" /> event.
	/// </summary>
	public class AdjustOffsetValuesRoutedEventArgs : RoutedEventArgs
    {
        /// <summary>
        /// Both offsets are set once in the constructor and exposed only through getters, so
        /// handlers along the route all see the same pair.
        /// </summary>
        private double _OldOffset;

        private double _NewOffset;

        /// <summary>
        /// Initializes a new instance of the <see cref="AdjustOffsetValuesRoutedEventArgs"/> class.
        /// </summary>
        /// <param name="routedEvent">The routed event identifier for this instance of the <see cref="AdjustOffsetValuesRoutedEventArgs"/> class.</param>
        /// <param name="oldOffset">The offset before the change.</param>
        /// <param name="newOffset">The offset after the change.</param>
        public AdjustOffsetValuesRoutedEventArgs(RoutedEvent routedEvent, double oldOffset, double newOffset) : base(routedEvent)
        {
            // Old is the stop's offset when the event is raised and new is the requested value;
            // the stop has not moved yet.
            _OldOffset = oldOffset;
            _NewOffset = newOffset;
        }

        /// <summary>
        /// Returns the offset before the change.
        /// </summary>
        public double OldOffset
        {
	        get
            {
                return _OldOffset;
            }
        }

        /// <summary>
        /// Returns the offset after the change.
        /// </summary>
        public double NewOffset
        {
	        get
            {
                return _NewOffset;
            }
        }
    }

    /// <summary>
    /// Represents the method that handles the <see cref="LinearGradientStop.AdjustOffsetValues"/> event.
    /// </summary>
	/// <param name="sender">The object where the event handler is attached.</param>
	/// <param name="e">The event data.</param>
    public delegate void AdjustOffsetValuesRoutedEventHandler(object sender, AdjustOffsetValuesRoutedEventArgs e);
}
