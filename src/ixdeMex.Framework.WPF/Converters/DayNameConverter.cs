/*
 * Converts a day name given in the current culture's shortest form into either the abbreviated
 * name or the first letter of the full name, for one-way bindings. Convert gets a Gregorian
 * DateTimeFormatInfo from GetCurrentDateFormat and finds the index whose shortest name equals the
 * input. GetValue then picks the output form for that index from Mode, and Casing is applied last.
 * Both settings are plain instance properties, so one converter instance applies the same form to
 * every binding that uses it.
 */
using System;
using System.Globalization;
using System.Linq;
using System.Windows.Data;

namespace ixdeMex.Framework.WPF.Converters
{

public class DayNameConverter : IValueConverter
{

    /// <summary>
    /// Default leaves the name as the culture formats it; Upper and Lower recase it using the
    /// current culture's rules, since ToUpper and ToLower get no culture argument.
    /// </summary>
    public enum DayNameCasing
    {
        Default,
        Lower,
        Upper
    }

    public enum DayNameMode
    {
        Abbreviated,
        FirstLetter
    }

    private DayNameCasing _Casing = default( DayNameCasing );

    public DayNameCasing Casing
    {
        get => _Casing;
        set => _Casing = value;
    }

    private DayNameMode _Mode = default( DayNameMode );

    public DayNameMode Mode
    {
        get => _Mode;
        set => _Mode = value;
    }

    /// <summary>
    /// These are the same values the field initialisers give, because Default and Abbreviated are
    /// the first members of their enums.
    /// </summary>
    public DayNameConverter()
    {
        this.Casing = DayNameCasing.Default;
        this.Mode   = DayNameMode.Abbreviated;
    }

    public object Convert(
        object    value,
        Type      targetType,
        object    parameter,
        CultureInfo culture )
    {
        // Any non-string input, including null, skips the search and yields null; the culture
        // argument is not used, and every lookup follows CultureInfo.CurrentCulture.
        if( value is string )
        {
            string dayName = Microsoft.VisualBasic.CompilerServices.Conversions.ToString(value);
            DateTimeFormatInfo dateFormat = GetCurrentDateFormat();

            // The loop bound is inclusive, so the seven day names give indexes 0 through 6.
            var loopTo = checked( dateFormat.ShortestDayNames.Count() - 1 );
            for( int i = 0; i <= loopTo; i++ )
            {
                // The comparison is ordinal and case-sensitive. With en-US, "Mo" matches index 1
                // and becomes "MON" in Abbreviated mode with Upper casing, while "mo" matches
                // nothing and the method returns null.
                if( Microsoft.VisualBasic.CompilerServices.Operators.CompareString(dateFormat.ShortestDayNames[i], dayName, false) == 0 )
                {
                    var name = GetValue( dateFormat, i );
                    if( this.Casing == DayNameCasing.Upper )
                    {
                        name = name.ToUpper();
                    }
                    else if( this.Casing == DayNameCasing.Lower )
                    {
                        name = name.ToLower();
                    }

                    return name;
                }
            }
        }

        return null;
    }

    private string GetValue(
        DateTimeFormatInfo dateFormat,
        int index )
    {
        switch( this.Mode )
        {
            case DayNameMode.Abbreviated:
                return dateFormat.AbbreviatedDayNames[index];
            // Takes the first character of the full day name, so "Monday" gives "M"; two days can
            // share a letter, as Tuesday and Thursday do in English.
            case DayNameMode.FirstLetter:
                return Microsoft.VisualBasic.CompilerServices.Conversions.ToString( dateFormat.DayNames[index].FirstOrDefault() );
            // Reached only if Mode holds a value outside its two named members; the shortest name
            // is then returned unchanged.
            default:
                return dateFormat.ShortestDayNames[index];
        }
    }

    public object ConvertBack(
        object value,
        Type targetType,
        object parameter,
        CultureInfo culture )
    {
        throw new NotImplementedException();
    }

    /// <summary>
    /// Finds the best matching Gregorian calendar
    /// and returns its DateTime format.
    /// Otherwise an invariant culture is used.
    /// </summary>
    private static DateTimeFormatInfo GetCurrentDateFormat()
    {
        if( CultureInfo.CurrentCulture.Calendar is GregorianCalendar )
        {
            return CultureInfo.CurrentCulture.DateTimeFormat;
        }

        foreach( var date in CultureInfo.CurrentCulture.OptionalCalendars )
        {
            if( date is GregorianCalendar )
            {
                // A fresh CultureInfo is created so that Calendar can be set on its own format
                // object without altering CultureInfo.CurrentCulture.
                var dateFormat = new CultureInfo( CultureInfo.CurrentCulture.Name ).DateTimeFormat;
                dateFormat.Calendar = date;

                return dateFormat;
            }
        }

        var fallbackFormat = new CultureInfo( CultureInfo.InvariantCulture.Name ).DateTimeFormat;
        fallbackFormat.Calendar = new GregorianCalendar();

        return fallbackFormat;
    }
}

}
