/*
 * Two-way converter between a flags enum and a bool that tells whether any bit of the enum passed
 * as ConverterParameter is set. Convert records the bound value. ConvertBack sets or clears the
 * parameter's bits in that recorded value, so a write-back depends on an earlier Convert on the
 * same instance.
 */
#region using

using System;
using System.Globalization;

#endregion

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Class Enum Flag Converter
    /// </summary>
    public class EnumFlagBooleanConverter : InstanceMarkupExtensionConverter<EnumFlagBooleanConverter>
    {
        private long _Mask;
        /// <summary>
        /// Holds the last enum value seen by Convert as a long; ConvertBack edits and returns it.
        /// </summary>
        private long _Selection;

        public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
        {
            object retVal;
            bool IsEnum = value is Enum;
            Type b = value?.GetType();
            bool IsEnumT;
            if ((parameter is null))
            {
                IsEnumT = false;
            }
            else
            {
                // The parameter must have exactly the value's runtime type, so a string or a
                // different enum type makes Convert return the value unchanged.
                IsEnumT = parameter.GetType() == b;
            }
            if (IsEnum && IsEnumT)
            {
                _Selection = Microsoft.VisualBasic.CompilerServices.Conversions.ToLong(value);
                _Mask = Microsoft.VisualBasic.CompilerServices.Conversions.ToLong(parameter);
                // Example: value 5 with mask 4 gives 5 & 4 = 4, so true; mask 2 gives 0, so false.
                retVal = (_Mask & _Selection) != 0L;
            }
            else
                retVal = value;
            return retVal;
        }

        public override object ConvertBack(object value, Type targetType, object parameter, CultureInfo culture)
        {
            object retVal;
            if (value is bool && parameter is Enum)
            {
                // target type is the enum type.
                Type enumType = parameter.GetType();
                _Mask = Microsoft.VisualBasic.CompilerServices.Conversions.ToLong(parameter);

                // Example: with _Selection 5 and mask 4, true keeps 5 and false gives 5 & ~4 = 1.
                if (value.Equals(true))
                    _Selection |= _Mask;
                else
                    _Selection &= ~_Mask;
                retVal = Enum.ToObject(enumType, _Selection);
            }
            else
                retVal = value;
            return retVal;
        }
    }
}
