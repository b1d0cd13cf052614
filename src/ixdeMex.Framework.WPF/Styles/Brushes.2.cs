/*
 * Builds a static lookup from string keys to factory delegates, each of which turns one fixed
 * color string into a WPF Brush through a single shared BrushConverter. The static constructor
 * fills _Map once, before Brushes is first used, and parses nothing itself. A color string is
 * parsed only when its delegate is invoked, and parsing repeats on every call because nothing here
 * stores the result. The keys fall into three kinds: named UI roles, Metro and VS entries, and
 * Swatch families of ten numbered steps each.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Styles
{
    public sealed partial class Brushes
    {
        /// <summary>
        /// The CLR runs this once, before the type is first touched, so callers need no setup call.
        /// Parsing is kept inside the lambdas, so a malformed color string cannot make this
        /// constructor throw. A static constructor that throws leaves the whole type unusable, and
        /// every later access raises TypeInitializationException. A bad entry here fails only the
        /// call that invokes it.
        /// </summary>
        static Brushes()
        {
            // One BrushConverter instance serves every entry. The lambdas capture the static field
            // rather than its current value, so they read _Converter each time they run. Because
            // it is assigned before any delegate exists, every entry finds a converter in place.
            // Reassigning the field later would change the converter that every entry uses.
            _Converter = new BrushConverter();

            // Keys use the default case-sensitive string comparison, so "errorbrush" does not
            // match "ErrorBrush". Entries are written through the indexer rather than Add, so
            // assigning the same key twice keeps the later delegate instead of throwing.
            _Map = new Dictionary<string, Func<Brush>>();
            // Each value is a Func<Brush>, so nothing is parsed at this point. When invoked,
            // ConvertFrom reads "#FFFF0B0B" as #AARRGGBB: alpha FF (fully opaque), red FF, green
            // 0B, blue 0B. ConvertFrom returns object, so the (Brush) cast turns any non-Brush
            // result into an InvalidCastException at call time. Any parse error likewise surfaces
            // only when the entry is invoked.
            _Map["ErrorBrush"] = () => (Brush)_Converter.ConvertFrom("#FFFF0B0B");
            _Map["DefaultErrorBackground"] = () => (Brush)_Converter.ConvertFrom("#FF494949");
            // The RGB part 16A4D8 appears again in SelectionBrush with a lower alpha and in
            // ControlFocusBorderBrush at full alpha. These are three separate strings, so changing
            // the accent here leaves the other two unchanged.
            _Map["AccentBrush"] = () => (Brush)_Converter.ConvertFrom("#FF16A4D8");
            _Map["AccentBrushOver"] = () => (Brush)_Converter.ConvertFrom("#FF90CB1F");
            _Map["AccentBrushPressed"] = () => (Brush)_Converter.ConvertFrom("#FF199ED8");
            _Map["AccentBrushDark"] = () => (Brush)_Converter.ConvertFrom("#FF147CA5");
            // This has the same RGB as AccentBrush but an alpha of 7F. 0x7F is 127 of 255, so the
            // brush is about half transparent and whatever lies beneath shows through.
            _Map["SelectionBrush"] = () => (Brush)_Converter.ConvertFrom("#7F16A4D8");
            // The same string is used by ControlOverBorderBrush. Both keys build their own brush
            // from their own literal, so editing one does not keep the other in step.
            _Map["AccentOverBrush"] = () => (Brush)_Converter.ConvertFrom("#FFC1D200");
            _Map["AccentBrushP10"] = () => (Brush)_Converter.ConvertFrom("#FF144E66");
            _Map["AccentBrushP15"] = () => (Brush)_Converter.ConvertFrom("#FF123847");
            // WhiteBrush's string is repeated by SwatchGrey000 at the end of the constructor. The
            // two keys are independent entries.
            _Map["BlackBrush"] = () => (Brush)_Converter.ConvertFrom("#FF000000");
            _Map["WhiteBrush"] = () => (Brush)_Converter.ConvertFrom("#FFFFFFFF");
            _Map["OffWhiteBrush"] = () => (Brush)_Converter.ConvertFrom("#FFF7F7F7");
            _Map["LightGreyBrush"] = () => (Brush)_Converter.ConvertFrom("#FF555555");
            _Map["LighterGreyBrush"] = () => (Brush)_Converter.ConvertFrom("#FF2D2D30");
            _Map["MidGreyBrush"] = () => (Brush)_Converter.ConvertFrom("#FF858585");
            _Map["DarkGreyBrush"] = () => (Brush)_Converter.ConvertFrom("#FF333334");
            _Map["MidBlackBrush"] = () => (Brush)_Converter.ConvertFrom("#FF333333");
            // FrostedBackground uses this same string. The two keys are separate entries and can
            // drift apart if only one is edited.
            _Map["OffBlackBrush"] = () => (Brush)_Converter.ConvertFrom("#FF1B1B1D");
            _Map["BackgroundBrush"] = () => (Brush)_Converter.ConvertFrom("#FF0E87B1");
            // ControlDisabledBorderBrush repeats this string. A change here does not carry over to
            // it.
            _Map["LightSep"] = () => (Brush)_Converter.ConvertFrom("#FF4A4A4A");
            _Map["LinkBrush"] = () => (Brush)_Converter.ConvertFrom("#FF044F67");
            _Map["LinkOverBrush"] = () => (Brush)_Converter.ConvertFrom("#FF0388B6");
            _Map["DarkMouseOverBackground"] = () => (Brush)_Converter.ConvertFrom("#FF107F87");
            _Map["FrostedBackground"] = () => (Brush)_Converter.ConvertFrom("#FF1B1B1D");
            // Alpha 72 is 114 of 255, about 45 percent opacity, over pure black. The result
            // darkens what it covers rather than hiding it.
            _Map["ShadowBrush"] = () => (Brush)_Converter.ConvertFrom("#72000000");
            // The Control* keys give background, foreground and border brushes, plus separate
            // over, focus, disabled and read-only variants. Each state has its own key, so the
            // lookup itself picks the state and no brush is derived from another.
            _Map["ControlBackgroundBrush"] = () => (Brush)_Converter.ConvertFrom("#FF252526");
            _Map["ControlForegroundBrush"] = () => (Brush)_Converter.ConvertFrom("#FFF1F1F1");
            _Map["ControlBorderBrush"] = () => (Brush)_Converter.ConvertFrom("#FF868687");
            _Map["ControlOverBorderBrush"] = () => (Brush)_Converter.ConvertFrom("#FFC1D200");
            _Map["ControlFocusBorderBrush"] = () => (Brush)_Converter.ConvertFrom("#FF16A4D8");
            _Map["ControlDisabledForegroundBrush"] = () => (Brush)_Converter.ConvertFrom("#FF686868");
            _Map["ControlDisabledBorderBrush"] = () => (Brush)_Converter.ConvertFrom("#FF4A4A4A");
            // Alpha 16 is 22 of 255, roughly 9 percent opacity, so this brush only faintly tints
            // what lies beneath. ControlReadOnlyBackgroundBrush on the next line uses the
            // identical string.
            _Map["ControlDisabledBackgroundBrush"] = () => (Brush)_Converter.ConvertFrom("#16535A62");
            _Map["ControlReadOnlyBackgroundBrush"] = () => (Brush)_Converter.ConvertFrom("#16535A62");
            // This is the same string as ErrorBrush, and MetroDarkRed gives the same value in
            // lowercase. All three are independent entries.
            _Map["ValidationBorderBrush"] = () => (Brush)_Converter.ConvertFrom("#FFFF0B0B");
            _Map["WarningForeground"] = () => (Brush)_Converter.ConvertFrom("#FFEE8903");
            _Map["OKForeground"] = () => (Brush)_Converter.ConvertFrom("#FF36B635");
            // This takes ControlBackgroundBrush's RGB 252526 and applies the alpha 72 used by
            // ShadowBrush, so about 45 percent of that background color is laid over what lies
            // beneath.
            _Map["SemiTransparentOverlay"] = () => (Brush)_Converter.ConvertFrom("#72252526");
            // The Metro keys come in Light and Dark pairs and use six-digit strings with no alpha.
            // The converter reads #RRGGBB as fully opaque. Hex digits are parsed without regard to
            // case, so lowercase strings such as "#00aba9" are accepted.
            _Map["MetroLightTeal"] = () => (Brush)_Converter.ConvertFrom("#00aba9");
            // The string here is identical to MetroDarkBlue's a few lines below. The two keys
            // still produce separate brushes.
            _Map["MetroDarkTeal"] = () => (Brush)_Converter.ConvertFrom("#2d89ef");
            _Map["MetroLightGreen"] = () => (Brush)_Converter.ConvertFrom("#8cbf26");
            _Map["MetroDarkGreen"] = () => (Brush)_Converter.ConvertFrom("#339933");
            _Map["MetroLightBlue"] = () => (Brush)_Converter.ConvertFrom("#1ba1e2");
            _Map["MetroDarkBlue"] = () => (Brush)_Converter.ConvertFrom("#2d89ef");
            _Map["MetroLightPurple"] = () => (Brush)_Converter.ConvertFrom("#a4c400");
            _Map["MetroDarkPurple"] = () => (Brush)_Converter.ConvertFrom("#0050ef");
            _Map["MetroLightBlueGrey"] = () => (Brush)_Converter.ConvertFrom("#644ea0");
            _Map["MetroDarkBlueGrey"] = () => (Brush)_Converter.ConvertFrom("#603cba");
            _Map["MetroLightYellow"] = () => (Brush)_Converter.ConvertFrom("#e3c800");
            _Map["MetroDarkYellow"] = () => (Brush)_Converter.ConvertFrom("#ee8904");
            _Map["MetroLightOrange"] = () => (Brush)_Converter.ConvertFrom("#f09609");
            _Map["MetroDarkOrange"] = () => (Brush)_Converter.ConvertFrom("#ff0097");
            _Map["MetroLightRed"] = () => (Brush)_Converter.ConvertFrom("#f0a30a");
            // This matches ErrorBrush and ValidationBorderBrush apart from letter case, which
            // makes no difference to the parsed color.
            _Map["MetroDarkRed"] = () => (Brush)_Converter.ConvertFrom("#ff0b0b");
            _Map["MetroLightGrey"] = () => (Brush)_Converter.ConvertFrom("#bfbfbf");
            _Map["MetroDarkGrey"] = () => (Brush)_Converter.ConvertFrom("#6d6e71");
            // The four VS keys go back to the eight-digit #AARRGGBB form, each with a full FF
            // alpha.
            _Map["VSSelectionBlue"] = () => (Brush)_Converter.ConvertFrom("#FF007ACC");
            _Map["VSHoverBlue"] = () => (Brush)_Converter.ConvertFrom("#FF3F3F46");
            _Map["VSOverBlue"] = () => (Brush)_Converter.ConvertFrom("#FF4B4B4B");
            _Map["VSLightBlue"] = () => (Brush)_Converter.ConvertFrom("#FF3399FF");
            // From here on, each Swatch family name has ten keys with suffixes 900, 800 and so on
            // down to 000, listed in that order. Most families are followed by a Vivid family with
            // the same ten suffixes. The suffix is only part of the key text and is not computed
            // here, so a step that is not written out has no entry.
            _Map["SwatchRed900"] = () => (Brush)_Converter.ConvertFrom("#FFEF5350");
            _Map["SwatchRed800"] = () => (Brush)_Converter.ConvertFrom("#FFE53935");
            _Map["SwatchRed700"] = () => (Brush)_Converter.ConvertFrom("#FFD32F2F");
            _Map["SwatchRed600"] = () => (Brush)_Converter.ConvertFrom("#FFC62828");
            _Map["SwatchRed500"] = () => (Brush)_Converter.ConvertFrom("#FFB71C1C");
            _Map["SwatchRed400"] = () => (Brush)_Converter.ConvertFrom("#FFFF8A80");
            _Map["SwatchRed300"] = () => (Brush)_Converter.ConvertFrom("#FFFF5252");
            _Map["SwatchRed200"] = () => (Brush)_Converter.ConvertFrom("#FFFF1744");
            _Map["SwatchRed100"] = () => (Brush)_Converter.ConvertFrom("#FFD50000");
            _Map["SwatchRed000"] = () => (Brush)_Converter.ConvertFrom("#FFFFCDD2");
            // All ten SwatchRedVivid strings, 900 through 000, are identical to SwatchMagenta900
            // through SwatchMagenta000 in the same order. Editing one family does not update the
            // other.
            _Map["SwatchRedVivid900"] = () => (Brush)_Converter.ConvertFrom("#FFEC407A");
            _Map["SwatchRedVivid800"] = () => (Brush)_Converter.ConvertFrom("#FFD81B60");
            _Map["SwatchRedVivid700"] = () => (Brush)_Converter.ConvertFrom("#FFC2185B");
            _Map["SwatchRedVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF880E4F");
            _Map["SwatchRedVivid500"] = () => (Brush)_Converter.ConvertFrom("#FFF06292");
            _Map["SwatchRedVivid400"] = () => (Brush)_Converter.ConvertFrom("#FFFF4081");
            _Map["SwatchRedVivid300"] = () => (Brush)_Converter.ConvertFrom("#FFF50057");
            _Map["SwatchRedVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFC51162");
            _Map["SwatchRedVivid100"] = () => (Brush)_Converter.ConvertFrom("#FFF8BBD0");
            // This repeats the string of SwatchRedVivid600, so 600 and 000 in this family give the
            // same color.
            _Map["SwatchRedVivid000"] = () => (Brush)_Converter.ConvertFrom("#FF880E4F");
            _Map["SwatchOrange900"] = () => (Brush)_Converter.ConvertFrom("#FFFFA726");
            _Map["SwatchOrange800"] = () => (Brush)_Converter.ConvertFrom("#FFFB8C00");
            _Map["SwatchOrange700"] = () => (Brush)_Converter.ConvertFrom("#FFF57C00");
            _Map["SwatchOrange600"] = () => (Brush)_Converter.ConvertFrom("#FFEF6C00");
            _Map["SwatchOrange500"] = () => (Brush)_Converter.ConvertFrom("#FFE65100");
            _Map["SwatchOrange400"] = () => (Brush)_Converter.ConvertFrom("#FFFFAB40");
            _Map["SwatchOrange300"] = () => (Brush)_Converter.ConvertFrom("#FFFF9100");
            _Map["SwatchOrange200"] = () => (Brush)_Converter.ConvertFrom("#FFFF6D00");
            _Map["SwatchOrange100"] = () => (Brush)_Converter.ConvertFrom("#FFFF9800");
            _Map["SwatchOrange000"] = () => (Brush)_Converter.ConvertFrom("#FFFFE0B2");
            // Several strings in this family also appear under SwatchPink keys: 800, 600, 500, 400
            // and 200 match SwatchPink800, 600, 500, 400 and 200. Each key still holds its own
            // literal.
            _Map["SwatchOrangeVivid900"] = () => (Brush)_Converter.ConvertFrom("#FFFF5722");
            _Map["SwatchOrangeVivid800"] = () => (Brush)_Converter.ConvertFrom("#FFF4511E");
            _Map["SwatchOrangeVivid700"] = () => (Brush)_Converter.ConvertFrom("#FFF43210");
            _Map["SwatchOrangeVivid600"] = () => (Brush)_Converter.ConvertFrom("#FFD84315");
            _Map["SwatchOrangeVivid500"] = () => (Brush)_Converter.ConvertFrom("#FFBF360C");
            _Map["SwatchOrangeVivid400"] = () => (Brush)_Converter.ConvertFrom("#FFFF9E80");
            _Map["SwatchOrangeVivid300"] = () => (Brush)_Converter.ConvertFrom("#FFFF6D42");
            _Map["SwatchOrangeVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFFF3D00");
            _Map["SwatchOrangeVivid100"] = () => (Brush)_Converter.ConvertFrom("#FFCC3300");
            _Map["SwatchOrangeVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFFFBCAA");
            _Map["SwatchYellow900"] = () => (Brush)_Converter.ConvertFrom("#FFFFEE58");
            _Map["SwatchYellow800"] = () => (Brush)_Converter.ConvertFrom("#FFFFEB3B");
            _Map["SwatchYellow700"] = () => (Brush)_Converter.ConvertFrom("#FFFDD835");
            _Map["SwatchYellow600"] = () => (Brush)_Converter.ConvertFrom("#FFFBC02D");
            _Map["SwatchYellow500"] = () => (Brush)_Converter.ConvertFrom("#FFF9A825");
            _Map["SwatchYellow400"] = () => (Brush)_Converter.ConvertFrom("#FFFFFF8D");
            _Map["SwatchYellow300"] = () => (Brush)_Converter.ConvertFrom("#FFFFFF00");
            _Map["SwatchYellow200"] = () => (Brush)_Converter.ConvertFrom("#FFFFEA00");
            _Map["SwatchYellow100"] = () => (Brush)_Converter.ConvertFrom("#FFFFD600");
            _Map["SwatchYellow000"] = () => (Brush)_Converter.ConvertFrom("#FFFFF9C4");
            // Each of SwatchLimeGreen800 through SwatchLimeGreen100 repeats a string from this
            // family. For example, SwatchLimeGreen800 equals SwatchYellowVivid900 and
            // SwatchLimeGreen700 equals SwatchYellowVivid800.
            _Map["SwatchYellowVivid900"] = () => (Brush)_Converter.ConvertFrom("#FFCDDC39");
            _Map["SwatchYellowVivid800"] = () => (Brush)_Converter.ConvertFrom("#FFC0CA33");
            _Map["SwatchYellowVivid700"] = () => (Brush)_Converter.ConvertFrom("#FFAFB42B");
            _Map["SwatchYellowVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF9E9D24");
            _Map["SwatchYellowVivid500"] = () => (Brush)_Converter.ConvertFrom("#FF827717");
            _Map["SwatchYellowVivid400"] = () => (Brush)_Converter.ConvertFrom("#FFF4FF81");
            _Map["SwatchYellowVivid300"] = () => (Brush)_Converter.ConvertFrom("#FFEEFF41");
            _Map["SwatchYellowVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFC6FF00");
            _Map["SwatchYellowVivid100"] = () => (Brush)_Converter.ConvertFrom("#FFAEEA00");
            _Map["SwatchYellowVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFF0F4C3");
            _Map["SwatchLimeGreen900"] = () => (Brush)_Converter.ConvertFrom("#FFD4E157");
            _Map["SwatchLimeGreen800"] = () => (Brush)_Converter.ConvertFrom("#FFCDDC39");
            _Map["SwatchLimeGreen700"] = () => (Brush)_Converter.ConvertFrom("#FFC0CA33");
            _Map["SwatchLimeGreen600"] = () => (Brush)_Converter.ConvertFrom("#FFAFB42B");
            _Map["SwatchLimeGreen500"] = () => (Brush)_Converter.ConvertFrom("#FF9E9D24");
            _Map["SwatchLimeGreen400"] = () => (Brush)_Converter.ConvertFrom("#FFF4FF81");
            _Map["SwatchLimeGreen300"] = () => (Brush)_Converter.ConvertFrom("#FFEEFF41");
            _Map["SwatchLimeGreen200"] = () => (Brush)_Converter.ConvertFrom("#FFC6FF00");
            _Map["SwatchLimeGreen100"] = () => (Brush)_Converter.ConvertFrom("#FFAEEA00");
            _Map["SwatchLimeGreen000"] = () => (Brush)_Converter.ConvertFrom("#FFF9FBE7");
            // The 000 step here uses the same string as the 900 step, so both ends of this family
            // give the same color.
            _Map["SwatchLimeGreenVivid900"] = () => (Brush)_Converter.ConvertFrom("#FFAFB42B");
            _Map["SwatchLimeGreenVivid800"] = () => (Brush)_Converter.ConvertFrom("#FF9E9D24");
            _Map["SwatchLimeGreenVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF827717");
            _Map["SwatchLimeGreenVivid600"] = () => (Brush)_Converter.ConvertFrom("#FFF0F4C3");
            _Map["SwatchLimeGreenVivid500"] = () => (Brush)_Converter.ConvertFrom("#FFE6EE9C");
            _Map["SwatchLimeGreenVivid400"] = () => (Brush)_Converter.ConvertFrom("#FFDCE775");
            _Map["SwatchLimeGreenVivid300"] = () => (Brush)_Converter.ConvertFrom("#FFD4E157");
            _Map["SwatchLimeGreenVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFCDDC39");
            _Map["SwatchLimeGreenVivid100"] = () => (Brush)_Converter.ConvertFrom("#FFC0CA33");
            _Map["SwatchLimeGreenVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFAFB42B");
            _Map["SwatchGreen900"] = () => (Brush)_Converter.ConvertFrom("#FF66BB6A");
            _Map["SwatchGreen800"] = () => (Brush)_Converter.ConvertFrom("#FF43A047");
            _Map["SwatchGreen700"] = () => (Brush)_Converter.ConvertFrom("#FF388E3C");
            _Map["SwatchGreen600"] = () => (Brush)_Converter.ConvertFrom("#FF2E7D32");
            _Map["SwatchGreen500"] = () => (Brush)_Converter.ConvertFrom("#FF1B5E20");
            _Map["SwatchGreen400"] = () => (Brush)_Converter.ConvertFrom("#FFB9F6CA");
            _Map["SwatchGreen300"] = () => (Brush)_Converter.ConvertFrom("#FF69F0AE");
            _Map["SwatchGreen200"] = () => (Brush)_Converter.ConvertFrom("#FF00E676");
            _Map["SwatchGreen100"] = () => (Brush)_Converter.ConvertFrom("#FF00C853");
            _Map["SwatchGreen000"] = () => (Brush)_Converter.ConvertFrom("#FFC8E6C9");
            // Every string in SwatchGreenVivid also appears among the SwatchGreen keys, though not
            // at matching steps. For example, Vivid900 equals Green800 and Vivid500 equals
            // Green100.
            _Map["SwatchGreenVivid900"] = () => (Brush)_Converter.ConvertFrom("#FF43A047");
            _Map["SwatchGreenVivid800"] = () => (Brush)_Converter.ConvertFrom("#FF388E3C");
            _Map["SwatchGreenVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF2E7D32");
            _Map["SwatchGreenVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF1B5E20");
            _Map["SwatchGreenVivid500"] = () => (Brush)_Converter.ConvertFrom("#FF00C853");
            _Map["SwatchGreenVivid400"] = () => (Brush)_Converter.ConvertFrom("#FF69F0AE");
            _Map["SwatchGreenVivid300"] = () => (Brush)_Converter.ConvertFrom("#FF00E676");
            _Map["SwatchGreenVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFB9F6CA");
            _Map["SwatchGreenVivid100"] = () => (Brush)_Converter.ConvertFrom("#FF69F0AE");
            _Map["SwatchGreenVivid000"] = () => (Brush)_Converter.ConvertFrom("#FF00E676");
            _Map["SwatchTeal900"] = () => (Brush)_Converter.ConvertFrom("#FF26A69A");
            _Map["SwatchTeal800"] = () => (Brush)_Converter.ConvertFrom("#FF00897B");
            _Map["SwatchTeal700"] = () => (Brush)_Converter.ConvertFrom("#FF00796B");
            _Map["SwatchTeal600"] = () => (Brush)_Converter.ConvertFrom("#FF00695C");
            _Map["SwatchTeal500"] = () => (Brush)_Converter.ConvertFrom("#FF004D40");
            _Map["SwatchTeal400"] = () => (Brush)_Converter.ConvertFrom("#FFA7FFEB");
            _Map["SwatchTeal300"] = () => (Brush)_Converter.ConvertFrom("#FF64FFDA");
            _Map["SwatchTeal200"] = () => (Brush)_Converter.ConvertFrom("#FF1DE9B6");
            _Map["SwatchTeal100"] = () => (Brush)_Converter.ConvertFrom("#FF00BFA5");
            _Map["SwatchTeal000"] = () => (Brush)_Converter.ConvertFrom("#FFB2DFDB");
            // Every SwatchTealVivid string also appears among the SwatchTeal keys. The last three
            // steps cycle through three of them again.
            _Map["SwatchTealVivid900"] = () => (Brush)_Converter.ConvertFrom("#FF00897B");
            _Map["SwatchTealVivid800"] = () => (Brush)_Converter.ConvertFrom("#FF00796B");
            _Map["SwatchTealVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF00695C");
            _Map["SwatchTealVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF004D40");
            _Map["SwatchTealVivid500"] = () => (Brush)_Converter.ConvertFrom("#FF00BFA5");
            _Map["SwatchTealVivid400"] = () => (Brush)_Converter.ConvertFrom("#FF64FFDA");
            _Map["SwatchTealVivid300"] = () => (Brush)_Converter.ConvertFrom("#FF1DE9B6");
            _Map["SwatchTealVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFA7FFEB");
            _Map["SwatchTealVivid100"] = () => (Brush)_Converter.ConvertFrom("#FF64FFDA");
            _Map["SwatchTealVivid000"] = () => (Brush)_Converter.ConvertFrom("#FF1DE9B6");
            // Steps 400 through 100 of SwatchCyan repeat SwatchTeal400 through SwatchTeal100
            // exactly.
            _Map["SwatchCyan900"] = () => (Brush)_Converter.ConvertFrom("#FF26C6DA");
            _Map["SwatchCyan800"] = () => (Brush)_Converter.ConvertFrom("#FF00ACC1");
            _Map["SwatchCyan700"] = () => (Brush)_Converter.ConvertFrom("#FF0097A7");
            _Map["SwatchCyan600"] = () => (Brush)_Converter.ConvertFrom("#FF00838F");
            _Map["SwatchCyan500"] = () => (Brush)_Converter.ConvertFrom("#FF006064");
            _Map["SwatchCyan400"] = () => (Brush)_Converter.ConvertFrom("#FFA7FFEB");
            _Map["SwatchCyan300"] = () => (Brush)_Converter.ConvertFrom("#FF64FFDA");
            _Map["SwatchCyan200"] = () => (Brush)_Converter.ConvertFrom("#FF1DE9B6");
            _Map["SwatchCyan100"] = () => (Brush)_Converter.ConvertFrom("#FF00BFA5");
            _Map["SwatchCyan000"] = () => (Brush)_Converter.ConvertFrom("#FFB2EBF2");
            // Steps 900 through 600 here equal SwatchCyan800 through SwatchCyan500. Steps 100 and
            // 000 repeat steps 500 and 400 of this family.
            _Map["SwatchCyanVivid900"] = () => (Brush)_Converter.ConvertFrom("#FF00ACC1");
            _Map["SwatchCyanVivid800"] = () => (Brush)_Converter.ConvertFrom("#FF0097A7");
            _Map["SwatchCyanVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF00838F");
            _Map["SwatchCyanVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF006064");
            _Map["SwatchCyanVivid500"] = () => (Brush)_Converter.ConvertFrom("#FF84FFFF");
            _Map["SwatchCyanVivid400"] = () => (Brush)_Converter.ConvertFrom("#FF18FFFF");
            _Map["SwatchCyanVivid300"] = () => (Brush)_Converter.ConvertFrom("#FF00E5FF");
            _Map["SwatchCyanVivid200"] = () => (Brush)_Converter.ConvertFrom("#FF00B8D4");
            _Map["SwatchCyanVivid100"] = () => (Brush)_Converter.ConvertFrom("#FF84FFFF");
            _Map["SwatchCyanVivid000"] = () => (Brush)_Converter.ConvertFrom("#FF18FFFF");
            _Map["SwatchLightBlue900"] = () => (Brush)_Converter.ConvertFrom("#FF42A5F5");
            _Map["SwatchLightBlue800"] = () => (Brush)_Converter.ConvertFrom("#FF1E88E5");
            _Map["SwatchLightBlue700"] = () => (Brush)_Converter.ConvertFrom("#FF1976D2");
            _Map["SwatchLightBlue600"] = () => (Brush)_Converter.ConvertFrom("#FF1565C0");
            _Map["SwatchLightBlue500"] = () => (Brush)_Converter.ConvertFrom("#FF0D47A1");
            _Map["SwatchLightBlue400"] = () => (Brush)_Converter.ConvertFrom("#FF82B1FF");
            _Map["SwatchLightBlue300"] = () => (Brush)_Converter.ConvertFrom("#FF448AFF");
            _Map["SwatchLightBlue200"] = () => (Brush)_Converter.ConvertFrom("#FF2979FF");
            _Map["SwatchLightBlue100"] = () => (Brush)_Converter.ConvertFrom("#FF2962FF");
            _Map["SwatchLightBlue000"] = () => (Brush)_Converter.ConvertFrom("#FFBBDEFB");
            // SwatchLightBlueVivid differs from SwatchLightBlue only at step 900; steps 800
            // through 000 are identical. The Blue, Indigo and Purple Vivid families follow the
            // same pattern against their base families.
            _Map["SwatchLightBlueVivid900"] = () => (Brush)_Converter.ConvertFrom("#FF2196F3");
            _Map["SwatchLightBlueVivid800"] = () => (Brush)_Converter.ConvertFrom("#FF1E88E5");
            _Map["SwatchLightBlueVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF1976D2");
            _Map["SwatchLightBlueVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF1565C0");
            _Map["SwatchLightBlueVivid500"] = () => (Brush)_Converter.ConvertFrom("#FF0D47A1");
            _Map["SwatchLightBlueVivid400"] = () => (Brush)_Converter.ConvertFrom("#FF82B1FF");
            _Map["SwatchLightBlueVivid300"] = () => (Brush)_Converter.ConvertFrom("#FF448AFF");
            _Map["SwatchLightBlueVivid200"] = () => (Brush)_Converter.ConvertFrom("#FF2979FF");
            _Map["SwatchLightBlueVivid100"] = () => (Brush)_Converter.ConvertFrom("#FF2962FF");
            _Map["SwatchLightBlueVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFBBDEFB");
            _Map["SwatchBlue900"] = () => (Brush)_Converter.ConvertFrom("#FF5C6BC0");
            _Map["SwatchBlue800"] = () => (Brush)_Converter.ConvertFrom("#FF3949AB");
            _Map["SwatchBlue700"] = () => (Brush)_Converter.ConvertFrom("#FF303F9F");
            _Map["SwatchBlue600"] = () => (Brush)_Converter.ConvertFrom("#FF283593");
            _Map["SwatchBlue500"] = () => (Brush)_Converter.ConvertFrom("#FF1A237E");
            _Map["SwatchBlue400"] = () => (Brush)_Converter.ConvertFrom("#FF8C9EFF");
            _Map["SwatchBlue300"] = () => (Brush)_Converter.ConvertFrom("#FF536DFE");
            _Map["SwatchBlue200"] = () => (Brush)_Converter.ConvertFrom("#FF3D5AFE");
            // This step uses the same string as SwatchBlue200, so 200 and 100 look alike.
            // SwatchBlueVivid repeats the pairing at its 200 and 100 steps.
            _Map["SwatchBlue100"] = () => (Brush)_Converter.ConvertFrom("#FF3D5AFE");
            _Map["SwatchBlue000"] = () => (Brush)_Converter.ConvertFrom("#FFC5CAE9");
            _Map["SwatchBlueVivid900"] = () => (Brush)_Converter.ConvertFrom("#FF3F51B5");
            _Map["SwatchBlueVivid800"] = () => (Brush)_Converter.ConvertFrom("#FF3949AB");
            _Map["SwatchBlueVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF303F9F");
            _Map["SwatchBlueVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF283593");
            _Map["SwatchBlueVivid500"] = () => (Brush)_Converter.ConvertFrom("#FF1A237E");
            _Map["SwatchBlueVivid400"] = () => (Brush)_Converter.ConvertFrom("#FF8C9EFF");
            _Map["SwatchBlueVivid300"] = () => (Brush)_Converter.ConvertFrom("#FF536DFE");
            _Map["SwatchBlueVivid200"] = () => (Brush)_Converter.ConvertFrom("#FF3D5AFE");
            _Map["SwatchBlueVivid100"] = () => (Brush)_Converter.ConvertFrom("#FF3D5AFE");
            _Map["SwatchBlueVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFC5CAE9");
            // SwatchIndigoVivid, starting ten lines below, matches this family at every step
            // except 900.
            _Map["SwatchIndigo900"] = () => (Brush)_Converter.ConvertFrom("#FF7E57C2");
            _Map["SwatchIndigo800"] = () => (Brush)_Converter.ConvertFrom("#FF5E35B1");
            _Map["SwatchIndigo700"] = () => (Brush)_Converter.ConvertFrom("#FF512DA8");
            _Map["SwatchIndigo600"] = () => (Brush)_Converter.ConvertFrom("#FF4527A0");
            _Map["SwatchIndigo500"] = () => (Brush)_Converter.ConvertFrom("#FF311B92");
            _Map["SwatchIndigo400"] = () => (Brush)_Converter.ConvertFrom("#FFB388FF");
            _Map["SwatchIndigo300"] = () => (Brush)_Converter.ConvertFrom("#FF7C4DFF");
            _Map["SwatchIndigo200"] = () => (Brush)_Converter.ConvertFrom("#FF651FFF");
            _Map["SwatchIndigo100"] = () => (Brush)_Converter.ConvertFrom("#FF6200EA");
            _Map["SwatchIndigo000"] = () => (Brush)_Converter.ConvertFrom("#FFD1C4E9");
            _Map["SwatchIndigoVivid900"] = () => (Brush)_Converter.ConvertFrom("#FF673AB7");
            _Map["SwatchIndigoVivid800"] = () => (Brush)_Converter.ConvertFrom("#FF5E35B1");
            _Map["SwatchIndigoVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF512DA8");
            _Map["SwatchIndigoVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF4527A0");
            _Map["SwatchIndigoVivid500"] = () => (Brush)_Converter.ConvertFrom("#FF311B92");
            _Map["SwatchIndigoVivid400"] = () => (Brush)_Converter.ConvertFrom("#FFB388FF");
            _Map["SwatchIndigoVivid300"] = () => (Brush)_Converter.ConvertFrom("#FF7C4DFF");
            _Map["SwatchIndigoVivid200"] = () => (Brush)_Converter.ConvertFrom("#FF651FFF");
            _Map["SwatchIndigoVivid100"] = () => (Brush)_Converter.ConvertFrom("#FF6200EA");
            _Map["SwatchIndigoVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFD1C4E9");
            // As with Indigo, SwatchPurpleVivid differs from this family only in its 900 string.
            _Map["SwatchPurple900"] = () => (Brush)_Converter.ConvertFrom("#FFAB47BC");
            _Map["SwatchPurple800"] = () => (Brush)_Converter.ConvertFrom("#FF8E24AA");
            _Map["SwatchPurple700"] = () => (Brush)_Converter.ConvertFrom("#FF7B1FA2");
            _Map["SwatchPurple600"] = () => (Brush)_Converter.ConvertFrom("#FF6A1B9A");
            _Map["SwatchPurple500"] = () => (Brush)_Converter.ConvertFrom("#FF4A148C");
            _Map["SwatchPurple400"] = () => (Brush)_Converter.ConvertFrom("#FFEA80FC");
            _Map["SwatchPurple300"] = () => (Brush)_Converter.ConvertFrom("#FFE040FB");
            _Map["SwatchPurple200"] = () => (Brush)_Converter.ConvertFrom("#FFD500F9");
            _Map["SwatchPurple100"] = () => (Brush)_Converter.ConvertFrom("#FFAA00FF");
            _Map["SwatchPurple000"] = () => (Brush)_Converter.ConvertFrom("#FFE1BEE7");
            _Map["SwatchPurpleVivid900"] = () => (Brush)_Converter.ConvertFrom("#FF9C27B0");
            _Map["SwatchPurpleVivid800"] = () => (Brush)_Converter.ConvertFrom("#FF8E24AA");
            _Map["SwatchPurpleVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF7B1FA2");
            _Map["SwatchPurpleVivid600"] = () => (Brush)_Converter.ConvertFrom("#FF6A1B9A");
            _Map["SwatchPurpleVivid500"] = () => (Brush)_Converter.ConvertFrom("#FF4A148C");
            _Map["SwatchPurpleVivid400"] = () => (Brush)_Converter.ConvertFrom("#FFEA80FC");
            _Map["SwatchPurpleVivid300"] = () => (Brush)_Converter.ConvertFrom("#FFE040FB");
            _Map["SwatchPurpleVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFD500F9");
            _Map["SwatchPurpleVivid100"] = () => (Brush)_Converter.ConvertFrom("#FFAA00FF");
            _Map["SwatchPurpleVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFE1BEE7");
            // This family is identical to SwatchRedVivid. Its 000 step repeats its 600 string.
            _Map["SwatchMagenta900"] = () => (Brush)_Converter.ConvertFrom("#FFEC407A");
            _Map["SwatchMagenta800"] = () => (Brush)_Converter.ConvertFrom("#FFD81B60");
            _Map["SwatchMagenta700"] = () => (Brush)_Converter.ConvertFrom("#FFC2185B");
            _Map["SwatchMagenta600"] = () => (Brush)_Converter.ConvertFrom("#FF880E4F");
            _Map["SwatchMagenta500"] = () => (Brush)_Converter.ConvertFrom("#FFF06292");
            _Map["SwatchMagenta400"] = () => (Brush)_Converter.ConvertFrom("#FFFF4081");
            _Map["SwatchMagenta300"] = () => (Brush)_Converter.ConvertFrom("#FFF50057");
            _Map["SwatchMagenta200"] = () => (Brush)_Converter.ConvertFrom("#FFC51162");
            _Map["SwatchMagenta100"] = () => (Brush)_Converter.ConvertFrom("#FFF8BBD0");
            _Map["SwatchMagenta000"] = () => (Brush)_Converter.ConvertFrom("#FF880E4F");
            // Steps 900 through 100 here equal SwatchMagenta800 through SwatchMagenta000, shifted
            // down by one step. Only step 000 brings in a new string.
            _Map["SwatchMagentaVivid900"] = () => (Brush)_Converter.ConvertFrom("#FFD81B60");
            _Map["SwatchMagentaVivid800"] = () => (Brush)_Converter.ConvertFrom("#FFC2185B");
            _Map["SwatchMagentaVivid700"] = () => (Brush)_Converter.ConvertFrom("#FF880E4F");
            _Map["SwatchMagentaVivid600"] = () => (Brush)_Converter.ConvertFrom("#FFF06292");
            _Map["SwatchMagentaVivid500"] = () => (Brush)_Converter.ConvertFrom("#FFFF4081");
            _Map["SwatchMagentaVivid400"] = () => (Brush)_Converter.ConvertFrom("#FFF50057");
            _Map["SwatchMagentaVivid300"] = () => (Brush)_Converter.ConvertFrom("#FFC51162");
            _Map["SwatchMagentaVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFF8BBD0");
            _Map["SwatchMagentaVivid100"] = () => (Brush)_Converter.ConvertFrom("#FF880E4F");
            _Map["SwatchMagentaVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFFC5C65");
            // Steps 900 and 300 share a string, and step 100 repeats SwatchOrange100.
            _Map["SwatchPink900"] = () => (Brush)_Converter.ConvertFrom("#FFFF8A65");
            _Map["SwatchPink800"] = () => (Brush)_Converter.ConvertFrom("#FFF4511E");
            _Map["SwatchPink700"] = () => (Brush)_Converter.ConvertFrom("#FFE64A19");
            _Map["SwatchPink600"] = () => (Brush)_Converter.ConvertFrom("#FFD84315");
            _Map["SwatchPink500"] = () => (Brush)_Converter.ConvertFrom("#FFBF360C");
            _Map["SwatchPink400"] = () => (Brush)_Converter.ConvertFrom("#FFFF9E80");
            _Map["SwatchPink300"] = () => (Brush)_Converter.ConvertFrom("#FFFF8A65");
            _Map["SwatchPink200"] = () => (Brush)_Converter.ConvertFrom("#FFFF3D00");
            _Map["SwatchPink100"] = () => (Brush)_Converter.ConvertFrom("#FFFF9800");
            _Map["SwatchPink000"] = () => (Brush)_Converter.ConvertFrom("#FFFFDA35");
            // Steps 800 through 000 of SwatchPinkVivid equal SwatchRed800 through SwatchRed000.
            // Only step 900 differs from the red family.
            _Map["SwatchPinkVivid900"] = () => (Brush)_Converter.ConvertFrom("#FFF44336");
            _Map["SwatchPinkVivid800"] = () => (Brush)_Converter.ConvertFrom("#FFE53935");
            _Map["SwatchPinkVivid700"] = () => (Brush)_Converter.ConvertFrom("#FFD32F2F");
            _Map["SwatchPinkVivid600"] = () => (Brush)_Converter.ConvertFrom("#FFC62828");
            _Map["SwatchPinkVivid500"] = () => (Brush)_Converter.ConvertFrom("#FFB71C1C");
            _Map["SwatchPinkVivid400"] = () => (Brush)_Converter.ConvertFrom("#FFFF8A80");
            _Map["SwatchPinkVivid300"] = () => (Brush)_Converter.ConvertFrom("#FFFF5252");
            _Map["SwatchPinkVivid200"] = () => (Brush)_Converter.ConvertFrom("#FFFF1744");
            _Map["SwatchPinkVivid100"] = () => (Brush)_Converter.ConvertFrom("#FFD50000");
            _Map["SwatchPinkVivid000"] = () => (Brush)_Converter.ConvertFrom("#FFFFCDD2");
            _Map["SwatchBlueGrey900"] = () => (Brush)_Converter.ConvertFrom("#FF78909C");
            _Map["SwatchBlueGrey800"] = () => (Brush)_Converter.ConvertFrom("#FF546E7A");
            _Map["SwatchBlueGrey700"] = () => (Brush)_Converter.ConvertFrom("#FF455A64");
            _Map["SwatchBlueGrey600"] = () => (Brush)_Converter.ConvertFrom("#FF37474F");
            _Map["SwatchBlueGrey500"] = () => (Brush)_Converter.ConvertFrom("#FF263238");
            _Map["SwatchBlueGrey400"] = () => (Brush)_Converter.ConvertFrom("#FFCFD8DC");
            _Map["SwatchBlueGrey300"] = () => (Brush)_Converter.ConvertFrom("#FFB0BEC5");
            _Map["SwatchBlueGrey200"] = () => (Brush)_Converter.ConvertFrom("#FF90A4AE");
            _Map["SwatchBlueGrey100"] = () => (Brush)_Converter.ConvertFrom("#FF607D8B");
            _Map["SwatchBlueGrey000"] = () => (Brush)_Converter.ConvertFrom("#FFC9FBFF");
            // SwatchCoolGrey repeats SwatchBlueGrey string for string at all ten steps. The Grey
            // families have no Vivid variants.
            _Map["SwatchCoolGrey900"] = () => (Brush)_Converter.ConvertFrom("#FF78909C");
            _Map["SwatchCoolGrey800"] = () => (Brush)_Converter.ConvertFrom("#FF546E7A");
            _Map["SwatchCoolGrey700"] = () => (Brush)_Converter.ConvertFrom("#FF455A64");
            _Map["SwatchCoolGrey600"] = () => (Brush)_Converter.ConvertFrom("#FF37474F");
            _Map["SwatchCoolGrey500"] = () => (Brush)_Converter.ConvertFrom("#FF263238");
            _Map["SwatchCoolGrey400"] = () => (Brush)_Converter.ConvertFrom("#FFCFD8DC");
            _Map["SwatchCoolGrey300"] = () => (Brush)_Converter.ConvertFrom("#FFB0BEC5");
            _Map["SwatchCoolGrey200"] = () => (Brush)_Converter.ConvertFrom("#FF90A4AE");
            _Map["SwatchCoolGrey100"] = () => (Brush)_Converter.ConvertFrom("#FF607D8B");
            _Map["SwatchCoolGrey000"] = () => (Brush)_Converter.ConvertFrom("#FFC9FBFF");
            // In this family, 900 and 400 share a string, and so do 800 and 100.
            _Map["SwatchGrey900"] = () => (Brush)_Converter.ConvertFrom("#FFBDBDBD");
            _Map["SwatchGrey800"] = () => (Brush)_Converter.ConvertFrom("#FF9E9E9E");
            _Map["SwatchGrey700"] = () => (Brush)_Converter.ConvertFrom("#FF757575");
            _Map["SwatchGrey600"] = () => (Brush)_Converter.ConvertFrom("#FF616161");
            _Map["SwatchGrey500"] = () => (Brush)_Converter.ConvertFrom("#FF424242");
            _Map["SwatchGrey400"] = () => (Brush)_Converter.ConvertFrom("#FFBDBDBD");
            _Map["SwatchGrey300"] = () => (Brush)_Converter.ConvertFrom("#FFFAFAFA");
            _Map["SwatchGrey200"] = () => (Brush)_Converter.ConvertFrom("#FFEEEEEE");
            _Map["SwatchGrey100"] = () => (Brush)_Converter.ConvertFrom("#FF9E9E9E");
            // This is the same fully opaque white as WhiteBrush.
            _Map["SwatchGrey000"] = () => (Brush)_Converter.ConvertFrom("#FFFFFFFF");
            // Here 900 matches 200 and 800 matches 100, mirroring the repeats in SwatchGrey.
            _Map["SwatchWarmGrey900"] = () => (Brush)_Converter.ConvertFrom("#FFA1887F");
            _Map["SwatchWarmGrey800"] = () => (Brush)_Converter.ConvertFrom("#FF8D6E63");
            _Map["SwatchWarmGrey700"] = () => (Brush)_Converter.ConvertFrom("#FF795548");
            _Map["SwatchWarmGrey600"] = () => (Brush)_Converter.ConvertFrom("#FF6D4C41");
            _Map["SwatchWarmGrey500"] = () => (Brush)_Converter.ConvertFrom("#FF3E2723");
            _Map["SwatchWarmGrey400"] = () => (Brush)_Converter.ConvertFrom("#FFD7CCC8");
            _Map["SwatchWarmGrey300"] = () => (Brush)_Converter.ConvertFrom("#FFBCAAA4");
            _Map["SwatchWarmGrey200"] = () => (Brush)_Converter.ConvertFrom("#FFA1887F");
            _Map["SwatchWarmGrey100"] = () => (Brush)_Converter.ConvertFrom("#FF8D6E63");
            // After this last assignment the constructor ends. Nothing here makes the map
            // read-only, so its contents change later only if other code writes to _Map.
            _Map["SwatchWarmGrey000"] = () => (Brush)_Converter.ConvertFrom("#FFC8FFFF");
        }
    }
}
