/*
 * A TypeConverter that accepts strings and nullable enum types as conversion sources; other source
 * types are left to the base converter.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Type converter for a nullable enum value.
    /// </summary>
    public class NullableEnumTypeConverter : TypeConverter
    {
        #region "Constructor(s)"

        public NullableEnumTypeConverter() : base()
        {
        }

        #endregion

        #region "Converter Methods"

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            if (sourceType == typeof(string) || IsNullableEnum(sourceType))
                return true;
            return base.CanConvertFrom(context, sourceType);
        }

        private bool IsNullableEnum(Type t)
        {
            // GetUnderlyingType returns null for any type that is not Nullable<T>, so a plain enum
            // such as DayOfWeek gives false while DayOfWeek? gives true.
            var u = Nullable.GetUnderlyingType(t);
            return (u != null) && u.IsEnum;
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            return null;
        }

        #endregion
    }
}
