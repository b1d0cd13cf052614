/*
 * Turns an enum value into the text of its DescriptionAttribute, or the member's name when there
 * is none, for one-way bindings; other input yields null and writing back throws.
 */
using System;
using System.Reflection;
using System.ComponentModel;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{

public class EnumDescriptionConverter : IValueConverter
{

    public object Convert(
        object    value,
        Type      targetType,
        object    parameter,
        System.Globalization.CultureInfo culture )
    {
        if( !( value is Enum ) )
        {
            return null;
        }

        return GetEnumDescription( (Enum) value );
        
    }

    public object ConvertBack(
        object    value,
        Type      targetType,
        object    parameter,
        System.Globalization.CultureInfo culture )
    {
        throw new InvalidOperationException( "EnumDescriptionConverter can only be used OneWay." );
    }

    protected string GetEnumDescription( Enum value )
    {
        // GetField finds a field only for a single named member. A combined flags value such as
        // "Read, Write", or an undefined number, has no field, so ?. gives null and the ToString
        // text is returned.
        var attrs = ( DescriptionAttribute[] ) value.GetType().GetField( value.ToString() )?.GetCustomAttributes( typeof( DescriptionAttribute ), false );

        if( attrs != null && attrs.Length > 0 )
        {
            return attrs[0].Description;
        }

        return value.ToString();
    }

}

}
