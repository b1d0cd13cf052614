/*
 * Turns a FilterOperation value into what a filter builder shows for it: a localized label from
 * the resources and an icon geometry from Styles.Icons. Both converters switch over the same nine
 * operations, so a new operation needs a case in each or it falls to their defaults. Neither
 * supports converting back.
 */
namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    /// Maps each operation to its resource string, so the label follows the resources' current
    /// language.
    /// </summary>
    public class FilterOperationNameConverter : System.Windows.Data.IValueConverter
    {
        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // The value must be a boxed FilterOperation. A null value or a boxed value of another
            // type makes this cast throw rather than reach the default.
            switch ((FilterOperation)value)
            {
                case FilterOperation.Contains:
                    {
                        return My.Resources.Resources.Contains;
                    }

                case FilterOperation.Equals:
                    {
                        return My.Resources.Resources.EqualsLabel;
                    }

                case FilterOperation.NotEqual:
                    {
                        return My.Resources.Resources.NotEqual;
                    }

                case FilterOperation.StartsWith:
                    {
                        return My.Resources.Resources.StartsWith;
                    }

                case FilterOperation.EndsWith:
                    {
                        return My.Resources.Resources.EndsWith;
                    }

                case FilterOperation.GreaterOrEqual:
                    {
                        return My.Resources.Resources.GreaterThanEqual;
                    }

                case FilterOperation.LessOrEqual:
                    {
                        return My.Resources.Resources.LessThanEqual;
                    }

                case FilterOperation.GreaterThan:
                    {
                        return My.Resources.Resources.GreaterThan;
                    }

                case FilterOperation.LessThan:
                    {
                        return My.Resources.Resources.LessThan;
                    }

                // Any operation without a case, such as a number cast to the enum, gets the fixed
                // text "Unknown", which is not taken from the resources.
                default:
                    {
                        return "Unknown";
                    }
            }
        }

        /// <summary>
        /// Binding only runs from operation to label. A two-way binding that pushes a value back
        /// ends in NotSupportedException.
        /// </summary>
        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new System.NotSupportedException();
        }
    }

    /// <summary>
    /// Gives the icon for each operation under the same cast rules as the name converter. The
    /// result comes straight from Styles.Icons.
    /// </summary>
    public class FilterOperationIconConverter : System.Windows.Data.IValueConverter
    {
        public object Convert(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            switch ((FilterOperation)value)
            {
                case FilterOperation.Contains:
                    {
                        return Styles.Icons.FilterContainsGeometry;
                    }

                case FilterOperation.Equals:
                    {
                        return Styles.Icons.FilterEqualsGeometry;
                    }

                case FilterOperation.NotEqual:
                    {
                        return Styles.Icons.FilterNotEqualGeometry;
                    }

                case FilterOperation.StartsWith:
                    {
                        return Styles.Icons.FilterStartsWithGeometry;
                    }

                case FilterOperation.EndsWith:
                    {
                        return Styles.Icons.FilterEndsWithGeometry;
                    }

                case FilterOperation.GreaterOrEqual:
                    {
                        return Styles.Icons.FilterGreaterThanEqualGeometry;
                    }

                case FilterOperation.LessOrEqual:
                    {
                        return Styles.Icons.FilterLessThanEqualGeometry;
                    }

                case FilterOperation.GreaterThan:
                    {
                        return Styles.Icons.FilterGreaterThanGeometry;
                    }

                case FilterOperation.LessThan:
                    {
                        return Styles.Icons.FilterLessThanGeometry;
                    }

                // Here the fallback reuses the Contains icon. So an operation without a case still
                // shows a real shape, while its label reads "Unknown".
                default:
                    {
                        return Styles.Icons.FilterContainsGeometry;
                    }
            }
        }

        /// <summary>
        /// Icons are display-only, so converting back is not supported.
        /// </summary>
        public object ConvertBack(object value, System.Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            throw new System.NotSupportedException();
        }
    }
}
