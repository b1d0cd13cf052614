using System.Windows;
using System.Windows.Controls;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    ///     Provides a default <see cref="ColumnDefinition"/> for a spacing column of consistent width.
    /// </summary>
    public class ColumnSpacerDefinition : ColumnDefinition
    {
        /// <summary>
        ///     Initialises a new <see cref="ColumnSpacerDefinition"/> instance with a width of 20.
        /// </summary>
        public ColumnSpacerDefinition()
        {
            // Min and Max are pinned to the same value as Width, so the grid can never stretch or
            // shrink the spacer. A star or Auto width would be ignored by this clamp.
            Width = new GridLength(20.0d);
            MinWidth = 20.0d;
            MaxWidth = 20.0d;
        }
    }

    /// <summary>
    ///     Provides a default <see cref="ColumnDefinition"/> for a small spacing column of consistent width.
    /// </summary>
    public class SmallColumnSpacerDefinition : ColumnDefinition
    {
        /// <summary>
        ///     Initialises a new <see cref="SmallColumnSpacerDefinition"/> instance with a width of 10.
        /// </summary>
        public SmallColumnSpacerDefinition()
        {
            // Half the standard column spacer, for tighter gaps.
            Width = new GridLength(10.0d);
            MinWidth = 10.0d;
            MaxWidth = 10.0d;
        }
    }

    /// <summary>
    ///     Provides a default <see cref="RowDefinition"/> for a small spacing row of consistent height.
    /// </summary>
    public class SmallRowSpacerDefinition : RowDefinition
    {
        /// <summary>
        ///     Initialises a new <see cref="SmallRowSpacerDefinition"/> instance with a height of 5.
        /// </summary>
        public SmallRowSpacerDefinition()
        {
            // The smallest spacer, at half the standard row spacer. It is fixed like the others,
            // so changing Height alone has no effect unless Min and Max are changed too.
            Height = new GridLength(5.0d);
            MinHeight = 5.0d;
            MaxHeight = 5.0d;
        }
    }

    /// <summary>
    ///     Provides a default <see cref="RowDefinition"/> for a large spacing row of consistent height.
    /// </summary>
    public class LargeRowSpacerDefinition : RowDefinition
    {
        /// <summary>
        ///     Initialises a new <see cref="LargeRowSpacerDefinition"/> instance with a height of 20.
        /// </summary>
        public LargeRowSpacerDefinition()
        {
            // Same fixed size as the standard column spacer, so horizontal and vertical large gaps
            // match.
            Height = new GridLength(20.0d);
            MinHeight = 20.0d;
            MaxHeight = 20.0d;
        }
    }

    /// <summary>
    ///     Provides a default <see cref="RowDefinition"/> for a spacing row of consistent height.
    /// </summary>
    public class RowSpacerDefinition : RowDefinition
    {
        /// <summary>
        ///     Initialises a new <see cref="RowSpacerDefinition"/> instance with a height of 10.
        /// </summary>
        public RowSpacerDefinition()
        {
            // Standard row gap. Row sizes run 5, 10 and 20, while columns use 10 and 20.
            Height = new GridLength(10.0d);
            MinHeight = 10.0d;
            MaxHeight = 10.0d;
        }
    }
}
