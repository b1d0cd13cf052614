/*
 * Lets an array-typed property accept a single value of its element type by wrapping that value in
 * a one-element array. CanConvertFrom reads the element type from the property descriptor in the
 * context and approves a source type that matches it exactly; other source types go to the base
 * converter. ConvertFrom then builds the array. Conversion to other types is left to the base
 * TypeConverter.
 */
using System;
using System.ComponentModel;
using System.Globalization;

namespace ixdeMex.Framework.WPF.Converters
{
    /// <summary>
    /// Type converter that can be used on an object array.
    /// </summary>
    public class ArrayTypeConverter : TypeConverter
    {
        #region "Constructor"

        public ArrayTypeConverter() : base()
        {
        }

        #endregion

        #region "Converter Methods"

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            var propType = context.PropertyDescriptor.PropertyType;
            // A non-array property is treated as a usage error and throws
            // InvalidOperationException rather than returning false.
            if (!propType.IsArray)
                throw new InvalidOperationException("ArrayTypeConverter must be used on properties of type Array");
            var arrType = propType.GetElementType();
            // Only an exact match counts: for an int[] property an int source returns true, while
            // a long source falls through to the base check.
            if (sourceType == arrType)
                return true;
            return base.CanConvertFrom(context, sourceType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            // The result is an array of the property's element type holding just the given value;
            // without a property context it is an object[].
            var propType = context?.PropertyDescriptor?.PropertyType;
            var elemType = propType != null && propType.IsArray ? propType.GetElementType() : typeof(object);
            // For an int[] property and the value 5, this yields an int[] holding 5; SetValue
            // throws InvalidCastException if the value cannot be stored as the element type.
            Array result = Array.CreateInstance(elemType, 1);
            result.SetValue(value, 0);
            return result;
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return base.CanConvertTo(context, destinationType);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            return base.ConvertTo(context, culture, value, destinationType);
        }

        #endregion
    }
}
