/*
 * Maps an angle in degrees, given as a double or an int, to a bitmap Rotation value.
 */
#region using

using System;
using System.Windows.Media.Imaging;

#endregion

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Class Rotation Converter
    /// </summary>
    public class RotationConverter : MarkupExtensionConverter<RotationConverter>
    {
        public override object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Rotate0 is the result for every value other than exactly 90, 180 or 270, including
            // 360, -90, null and other types.
            Rotation retVal = Rotation.Rotate0;
            if (value is double)
            {
                double doubleValue = (double)value;

                // Doubles are compared exactly, so 90.0 gives Rotate90 but 89.9999 gives Rotate0.
                if (doubleValue == 90)
                    retVal = Rotation.Rotate90;
                else if (doubleValue == 180)
                    retVal = Rotation.Rotate180;
                else if (doubleValue == 270)
                    retVal = Rotation.Rotate270;
            }
            else if (value is int)
            {
                int intValue = (int)value;

                switch (intValue)
                {
                    case 90:
                        {
                            retVal = Rotation.Rotate90;
                            break;
                        }

                    case 180:
                        {
                            retVal = Rotation.Rotate180;
                            break;
                        }

                    case 270:
                        {
                            retVal = Rotation.Rotate270;
                            break;
                        }
                }
            }
            return retVal;
        }
    }
}
