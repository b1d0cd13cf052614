/*
 * Holds the shared static state of the Brushes class: one BrushConverter, a case-insensitive map
 * from colour name to swatch, and the backing fields behind the brush properties. The map's values
 * are delegates that call the swatch properties. A lookup therefore builds only the swatch asked
 * for, returns the same cached instance as a direct read, and reflects any brush assigned through
 * a setter. The delegates do not run while _Map is built, so the static initializer never reads
 * the swatch fields, and their being declared after the map does not matter. The map holds 30 rows
 * of ten grades, or 300 keys, one per swatch field.
 */
using System;
using System.Collections.Generic;
using System.Windows;
using System.Windows.Media;

using static ixdeMex.Framework.WPF.Styles.Colors;


namespace ixdeMex.Framework.WPF.Styles
{
    public sealed partial class Brushes
    {
        /// <summary>
        /// One converter is kept for the whole class and shared by all callers instead of being
        /// created per conversion.
        /// </summary>
        private static readonly BrushConverter _Converter = new BrushConverter();
        /// <summary>
        /// Swatch lookup by colour name, keyed with nameof on the members of Colors brought in by
        /// the using static. Renaming a Colors member therefore renames its key, and callers asking
        /// for the old name stop finding it. The comparer ignores case with invariant rules, so
        /// "red900", "Red900" and "RED900" all reach the same entry. A repeated name in this
        /// initializer throws while the type initializes, which makes the whole class unusable.
        /// Looking up an absent name through the indexer throws KeyNotFoundException, and a null
        /// name throws ArgumentNullException.
        /// </summary>
        private static readonly Dictionary<string, Func<Brush>> _Map =
            new Dictionary<string, Func<Brush>>(StringComparer.InvariantCultureIgnoreCase)
            {
                { nameof(Red900), () => SwatchRed900 },
                { nameof(Red800), () => SwatchRed800 },
                { nameof(Red700), () => SwatchRed700 },
                { nameof(Red600), () => SwatchRed600 },
                { nameof(Red500), () => SwatchRed500 },
                { nameof(Red400), () => SwatchRed400 },
                { nameof(Red300), () => SwatchRed300 },
                { nameof(Red200), () => SwatchRed200 },
                { nameof(Red100), () => SwatchRed100 },
                { nameof(Red000), () => SwatchRed000 },

                { nameof(RedVivid900), () => SwatchRedVivid900 },
                { nameof(RedVivid800), () => SwatchRedVivid800 },
                { nameof(RedVivid700), () => SwatchRedVivid700 },
                { nameof(RedVivid600), () => SwatchRedVivid600 },
                { nameof(RedVivid500), () => SwatchRedVivid500 },
                { nameof(RedVivid400), () => SwatchRedVivid400 },
                { nameof(RedVivid300), () => SwatchRedVivid300 },
                { nameof(RedVivid200), () => SwatchRedVivid200 },
                { nameof(RedVivid100), () => SwatchRedVivid100 },
                { nameof(RedVivid000), () => SwatchRedVivid000 },

                { nameof(Orange900), () => SwatchOrange900 },
                { nameof(Orange800), () => SwatchOrange800 },
                { nameof(Orange700), () => SwatchOrange700 },
                { nameof(Orange600), () => SwatchOrange600 },
                { nameof(Orange500), () => SwatchOrange500 },
                { nameof(Orange400), () => SwatchOrange400 },
                { nameof(Orange300), () => SwatchOrange300 },
                { nameof(Orange200), () => SwatchOrange200 },
                { nameof(Orange100), () => SwatchOrange100 },
                { nameof(Orange000), () => SwatchOrange000 },

                { nameof(OrangeVivid900), () => SwatchOrangeVivid900 },
                { nameof(OrangeVivid800), () => SwatchOrangeVivid800 },
                { nameof(OrangeVivid700), () => SwatchOrangeVivid700 },
                { nameof(OrangeVivid600), () => SwatchOrangeVivid600 },
                { nameof(OrangeVivid500), () => SwatchOrangeVivid500 },
                { nameof(OrangeVivid400), () => SwatchOrangeVivid400 },
                { nameof(OrangeVivid300), () => SwatchOrangeVivid300 },
                { nameof(OrangeVivid200), () => SwatchOrangeVivid200 },
                { nameof(OrangeVivid100), () => SwatchOrangeVivid100 },
                { nameof(OrangeVivid000), () => SwatchOrangeVivid000 },

                { nameof(Yellow900), () => SwatchYellow900 },
                { nameof(Yellow800), () => SwatchYellow800 },
                { nameof(Yellow700), () => SwatchYellow700 },
                { nameof(Yellow600), () => SwatchYellow600 },
                { nameof(Yellow500), () => SwatchYellow500 },
                { nameof(Yellow400), () => SwatchYellow400 },
                { nameof(Yellow300), () => SwatchYellow300 },
                { nameof(Yellow200), () => SwatchYellow200 },
                { nameof(Yellow100), () => SwatchYellow100 },
                { nameof(Yellow000), () => SwatchYellow000 },

                { nameof(YellowVivid900), () => SwatchYellowVivid900 },
                { nameof(YellowVivid800), () => SwatchYellowVivid800 },
                { nameof(YellowVivid700), () => SwatchYellowVivid700 },
                { nameof(YellowVivid600), () => SwatchYellowVivid600 },
                { nameof(YellowVivid500), () => SwatchYellowVivid500 },
                { nameof(YellowVivid400), () => SwatchYellowVivid400 },
                { nameof(YellowVivid300), () => SwatchYellowVivid300 },
                { nameof(YellowVivid200), () => SwatchYellowVivid200 },
                { nameof(YellowVivid100), () => SwatchYellowVivid100 },
                { nameof(YellowVivid000), () => SwatchYellowVivid000 },


                { nameof(LimeGreen900), () => SwatchLimeGreen900 },
                { nameof(LimeGreen800), () => SwatchLimeGreen800 },
                { nameof(LimeGreen700), () => SwatchLimeGreen700 },
                { nameof(LimeGreen600), () => SwatchLimeGreen600 },
                { nameof(LimeGreen500), () => SwatchLimeGreen500 },
                { nameof(LimeGreen400), () => SwatchLimeGreen400 },
                { nameof(LimeGreen300), () => SwatchLimeGreen300 },
                { nameof(LimeGreen200), () => SwatchLimeGreen200 },
                { nameof(LimeGreen100), () => SwatchLimeGreen100 },
                { nameof(LimeGreen000), () => SwatchLimeGreen000 },

                { nameof(LimeGreenVivid900), () => SwatchLimeGreenVivid900 },
                { nameof(LimeGreenVivid800), () => SwatchLimeGreenVivid800 },
                { nameof(LimeGreenVivid700), () => SwatchLimeGreenVivid700 },
                { nameof(LimeGreenVivid600), () => SwatchLimeGreenVivid600 },
                { nameof(LimeGreenVivid500), () => SwatchLimeGreenVivid500 },
                { nameof(LimeGreenVivid400), () => SwatchLimeGreenVivid400 },
                { nameof(LimeGreenVivid300), () => SwatchLimeGreenVivid300 },
                { nameof(LimeGreenVivid200), () => SwatchLimeGreenVivid200 },
                { nameof(LimeGreenVivid100), () => SwatchLimeGreenVivid100 },
                { nameof(LimeGreenVivid000), () => SwatchLimeGreenVivid000 },


                { nameof(Green900), () => SwatchGreen900 },
                { nameof(Green800), () => SwatchGreen800 },
                { nameof(Green700), () => SwatchGreen700 },
                { nameof(Green600), () => SwatchGreen600 },
                { nameof(Green500), () => SwatchGreen500 },
                { nameof(Green400), () => SwatchGreen400 },
                { nameof(Green300), () => SwatchGreen300 },
                { nameof(Green200), () => SwatchGreen200 },
                { nameof(Green100), () => SwatchGreen100 },
                { nameof(Green000), () => SwatchGreen000 },

                { nameof(GreenVivid900), () => SwatchGreenVivid900 },
                { nameof(GreenVivid800), () => SwatchGreenVivid800 },
                { nameof(GreenVivid700), () => SwatchGreenVivid700 },
                { nameof(GreenVivid600), () => SwatchGreenVivid600 },
                { nameof(GreenVivid500), () => SwatchGreenVivid500 },
                { nameof(GreenVivid400), () => SwatchGreenVivid400 },
                { nameof(GreenVivid300), () => SwatchGreenVivid300 },
                { nameof(GreenVivid200), () => SwatchGreenVivid200 },
                { nameof(GreenVivid100), () => SwatchGreenVivid100 },
                { nameof(GreenVivid000), () => SwatchGreenVivid000 },


                { nameof(Teal900), () => SwatchTeal900 },
                { nameof(Teal800), () => SwatchTeal800 },
                { nameof(Teal700), () => SwatchTeal700 },
                { nameof(Teal600), () => SwatchTeal600 },
                { nameof(Teal500), () => SwatchTeal500 },
                { nameof(Teal400), () => SwatchTeal400 },
                { nameof(Teal300), () => SwatchTeal300 },
                { nameof(Teal200), () => SwatchTeal200 },
                { nameof(Teal100), () => SwatchTeal100 },
                { nameof(Teal000), () => SwatchTeal000 },

                { nameof(TealVivid900), () => SwatchTealVivid900 },
                { nameof(TealVivid800), () => SwatchTealVivid800 },
                { nameof(TealVivid700), () => SwatchTealVivid700 },
                { nameof(TealVivid600), () => SwatchTealVivid600 },
                { nameof(TealVivid500), () => SwatchTealVivid500 },
                { nameof(TealVivid400), () => SwatchTealVivid400 },
                { nameof(TealVivid300), () => SwatchTealVivid300 },
                { nameof(TealVivid200), () => SwatchTealVivid200 },
                { nameof(TealVivid100), () => SwatchTealVivid100 },
                { nameof(TealVivid000), () => SwatchTealVivid000 },


                { nameof(Cyan900), () => SwatchCyan900 },
                { nameof(Cyan800), () => SwatchCyan800 },
                { nameof(Cyan700), () => SwatchCyan700 },
                { nameof(Cyan600), () => SwatchCyan600 },
                { nameof(Cyan500), () => SwatchCyan500 },
                { nameof(Cyan400), () => SwatchCyan400 },
                { nameof(Cyan300), () => SwatchCyan300 },
                { nameof(Cyan200), () => SwatchCyan200 },
                { nameof(Cyan100), () => SwatchCyan100 },
                { nameof(Cyan000), () => SwatchCyan000 },

                { nameof(CyanVivid900), () => SwatchCyanVivid900 },
                { nameof(CyanVivid800), () => SwatchCyanVivid800 },
                { nameof(CyanVivid700), () => SwatchCyanVivid700 },
                { nameof(CyanVivid600), () => SwatchCyanVivid600 },
                { nameof(CyanVivid500), () => SwatchCyanVivid500 },
                { nameof(CyanVivid400), () => SwatchCyanVivid400 },
                { nameof(CyanVivid300), () => SwatchCyanVivid300 },
                { nameof(CyanVivid200), () => SwatchCyanVivid200 },
                { nameof(CyanVivid100), () => SwatchCyanVivid100 },
                { nameof(CyanVivid000), () => SwatchCyanVivid000 },


                { nameof(LightBlue900), () => SwatchLightBlue900 },
                { nameof(LightBlue800), () => SwatchLightBlue800 },
                { nameof(LightBlue700), () => SwatchLightBlue700 },
                { nameof(LightBlue600), () => SwatchLightBlue600 },
                { nameof(LightBlue500), () => SwatchLightBlue500 },
                { nameof(LightBlue400), () => SwatchLightBlue400 },
                { nameof(LightBlue300), () => SwatchLightBlue300 },
                { nameof(LightBlue200), () => SwatchLightBlue200 },
                { nameof(LightBlue100), () => SwatchLightBlue100 },
                { nameof(LightBlue000), () => SwatchLightBlue000 },

                { nameof(LightBlueVivid900), () => SwatchLightBlueVivid900 },
                { nameof(LightBlueVivid800), () => SwatchLightBlueVivid800 },
                { nameof(LightBlueVivid700), () => SwatchLightBlueVivid700 },
                { nameof(LightBlueVivid600), () => SwatchLightBlueVivid600 },
                { nameof(LightBlueVivid500), () => SwatchLightBlueVivid500 },
                { nameof(LightBlueVivid400), () => SwatchLightBlueVivid400 },
                { nameof(LightBlueVivid300), () => SwatchLightBlueVivid300 },
                { nameof(LightBlueVivid200), () => SwatchLightBlueVivid200 },
                { nameof(LightBlueVivid100), () => SwatchLightBlueVivid100 },
                { nameof(LightBlueVivid000), () => SwatchLightBlueVivid000 },


                { nameof(Blue900), () => SwatchBlue900 },
                { nameof(Blue800), () => SwatchBlue800 },
                { nameof(Blue700), () => SwatchBlue700 },
                { nameof(Blue600), () => SwatchBlue600 },
                { nameof(Blue500), () => SwatchBlue500 },
                { nameof(Blue400), () => SwatchBlue400 },
                { nameof(Blue300), () => SwatchBlue300 },
                { nameof(Blue200), () => SwatchBlue200 },
                { nameof(Blue100), () => SwatchBlue100 },
                { nameof(Blue000), () => SwatchBlue000 },

                { nameof(BlueVivid900), () => SwatchBlueVivid900 },
                { nameof(BlueVivid800), () => SwatchBlueVivid800 },
                { nameof(BlueVivid700), () => SwatchBlueVivid700 },
                { nameof(BlueVivid600), () => SwatchBlueVivid600 },
                { nameof(BlueVivid500), () => SwatchBlueVivid500 },
                { nameof(BlueVivid400), () => SwatchBlueVivid400 },
                { nameof(BlueVivid300), () => SwatchBlueVivid300 },
                { nameof(BlueVivid200), () => SwatchBlueVivid200 },
                { nameof(BlueVivid100), () => SwatchBlueVivid100 },
                { nameof(BlueVivid000), () => SwatchBlueVivid000 },


                { nameof(Indigo900), () => SwatchIndigo900 },
                { nameof(Indigo800), () => SwatchIndigo800 },
                { nameof(Indigo700), () => SwatchIndigo700 },
                { nameof(Indigo600), () => SwatchIndigo600 },
                { nameof(Indigo500), () => SwatchIndigo500 },
                { nameof(Indigo400), () => SwatchIndigo400 },
                { nameof(Indigo300), () => SwatchIndigo300 },
                { nameof(Indigo200), () => SwatchIndigo200 },
                { nameof(Indigo100), () => SwatchIndigo100 },
                { nameof(Indigo000), () => SwatchIndigo000 },

                { nameof(IndigoVivid900), () => SwatchIndigoVivid900 },
                { nameof(IndigoVivid800), () => SwatchIndigoVivid800 },
                { nameof(IndigoVivid700), () => SwatchIndigoVivid700 },
                { nameof(IndigoVivid600), () => SwatchIndigoVivid600 },
                { nameof(IndigoVivid500), () => SwatchIndigoVivid500 },
                { nameof(IndigoVivid400), () => SwatchIndigoVivid400 },
                { nameof(IndigoVivid300), () => SwatchIndigoVivid300 },
                { nameof(IndigoVivid200), () => SwatchIndigoVivid200 },
                { nameof(IndigoVivid100), () => SwatchIndigoVivid100 },
                { nameof(IndigoVivid000), () => SwatchIndigoVivid000 },


                { nameof(Purple900), () => SwatchPurple900 },
                { nameof(Purple800), () => SwatchPurple800 },
                { nameof(Purple700), () => SwatchPurple700 },
                { nameof(Purple600), () => SwatchPurple600 },
                { nameof(Purple500), () => SwatchPurple500 },
                { nameof(Purple400), () => SwatchPurple400 },
                { nameof(Purple300), () => SwatchPurple300 },
                { nameof(Purple200), () => SwatchPurple200 },
                { nameof(Purple100), () => SwatchPurple100 },
                { nameof(Purple000), () => SwatchPurple000 },

                { nameof(PurpleVivid900), () => SwatchPurpleVivid900 },
                { nameof(PurpleVivid800), () => SwatchPurpleVivid800 },
                { nameof(PurpleVivid700), () => SwatchPurpleVivid700 },
                { nameof(PurpleVivid600), () => SwatchPurpleVivid600 },
                { nameof(PurpleVivid500), () => SwatchPurpleVivid500 },
                { nameof(PurpleVivid400), () => SwatchPurpleVivid400 },
                { nameof(PurpleVivid300), () => SwatchPurpleVivid300 },
                { nameof(PurpleVivid200), () => SwatchPurpleVivid200 },
                { nameof(PurpleVivid100), () => SwatchPurpleVivid100 },
                { nameof(PurpleVivid000), () => SwatchPurpleVivid000 },


                { nameof(Magenta900), () => SwatchMagenta900 },
                { nameof(Magenta800), () => SwatchMagenta800 },
                { nameof(Magenta700), () => SwatchMagenta700 },
                { nameof(Magenta600), () => SwatchMagenta600 },
                { nameof(Magenta500), () => SwatchMagenta500 },
                { nameof(Magenta400), () => SwatchMagenta400 },
                { nameof(Magenta300), () => SwatchMagenta300 },
                { nameof(Magenta200), () => SwatchMagenta200 },
                { nameof(Magenta100), () => SwatchMagenta100 },
                { nameof(Magenta000), () => SwatchMagenta000 },

                { nameof(MagentaVivid900), () => SwatchMagentaVivid900 },
                { nameof(MagentaVivid800), () => SwatchMagentaVivid800 },
                { nameof(MagentaVivid700), () => SwatchMagentaVivid700 },
                { nameof(MagentaVivid600), () => SwatchMagentaVivid600 },
                { nameof(MagentaVivid500), () => SwatchMagentaVivid500 },
                { nameof(MagentaVivid400), () => SwatchMagentaVivid400 },
                { nameof(MagentaVivid300), () => SwatchMagentaVivid300 },
                { nameof(MagentaVivid200), () => SwatchMagentaVivid200 },
                { nameof(MagentaVivid100), () => SwatchMagentaVivid100 },
                { nameof(MagentaVivid000), () => SwatchMagentaVivid000 },


                { nameof(Pink900), () => SwatchPink900 },
                { nameof(Pink800), () => SwatchPink800 },
                { nameof(Pink700), () => SwatchPink700 },
                { nameof(Pink600), () => SwatchPink600 },
                { nameof(Pink500), () => SwatchPink500 },
                { nameof(Pink400), () => SwatchPink400 },
                { nameof(Pink300), () => SwatchPink300 },
                { nameof(Pink200), () => SwatchPink200 },
                { nameof(Pink100), () => SwatchPink100 },
                { nameof(Pink000), () => SwatchPink000 },

                { nameof(PinkVivid900), () => SwatchPinkVivid900 },
                { nameof(PinkVivid800), () => SwatchPinkVivid800 },
                { nameof(PinkVivid700), () => SwatchPinkVivid700 },
                { nameof(PinkVivid600), () => SwatchPinkVivid600 },
                { nameof(PinkVivid500), () => SwatchPinkVivid500 },
                { nameof(PinkVivid400), () => SwatchPinkVivid400 },
                { nameof(PinkVivid300), () => SwatchPinkVivid300 },
                { nameof(PinkVivid200), () => SwatchPinkVivid200 },
                { nameof(PinkVivid100), () => SwatchPinkVivid100 },
                { nameof(PinkVivid000), () => SwatchPinkVivid000 },


                { nameof(BlueGrey900), () => SwatchBlueGrey900 },
                { nameof(BlueGrey800), () => SwatchBlueGrey800 },
                { nameof(BlueGrey700), () => SwatchBlueGrey700 },
                { nameof(BlueGrey600), () => SwatchBlueGrey600 },
                { nameof(BlueGrey500), () => SwatchBlueGrey500 },
                { nameof(BlueGrey400), () => SwatchBlueGrey400 },
                { nameof(BlueGrey300), () => SwatchBlueGrey300 },
                { nameof(BlueGrey200), () => SwatchBlueGrey200 },
                { nameof(BlueGrey100), () => SwatchBlueGrey100 },
                { nameof(BlueGrey000), () => SwatchBlueGrey000 },

                { nameof(CoolGrey900), () => SwatchCoolGrey900 },
                { nameof(CoolGrey800), () => SwatchCoolGrey800 },
                { nameof(CoolGrey700), () => SwatchCoolGrey700 },
                { nameof(CoolGrey600), () => SwatchCoolGrey600 },
                { nameof(CoolGrey500), () => SwatchCoolGrey500 },
                { nameof(CoolGrey400), () => SwatchCoolGrey400 },
                { nameof(CoolGrey300), () => SwatchCoolGrey300 },
                { nameof(CoolGrey200), () => SwatchCoolGrey200 },
                { nameof(CoolGrey100), () => SwatchCoolGrey100 },
                { nameof(CoolGrey000), () => SwatchCoolGrey000 },

                { nameof(Grey900), () => SwatchGrey900 },
                { nameof(Grey800), () => SwatchGrey800 },
                { nameof(Grey700), () => SwatchGrey700 },
                { nameof(Grey600), () => SwatchGrey600 },
                { nameof(Grey500), () => SwatchGrey500 },
                { nameof(Grey400), () => SwatchGrey400 },
                { nameof(Grey300), () => SwatchGrey300 },
                { nameof(Grey200), () => SwatchGrey200 },
                { nameof(Grey100), () => SwatchGrey100 },
                { nameof(Grey000), () => SwatchGrey000 },

                { nameof(WarmGrey900), () => SwatchWarmGrey900 },
                { nameof(WarmGrey800), () => SwatchWarmGrey800 },
                { nameof(WarmGrey700), () => SwatchWarmGrey700 },
                { nameof(WarmGrey600), () => SwatchWarmGrey600 },
                { nameof(WarmGrey500), () => SwatchWarmGrey500 },
                { nameof(WarmGrey400), () => SwatchWarmGrey400 },
                { nameof(WarmGrey300), () => SwatchWarmGrey300 },
                { nameof(WarmGrey200), () => SwatchWarmGrey200 },
                { nameof(WarmGrey100), () => SwatchWarmGrey100 },
                { nameof(WarmGrey000), () => SwatchWarmGrey000 },
            };


        /// <summary>
        /// Theme brush slots, shared by every user of the class because they are static. Each one
        /// holds null until it is assigned.
        /// </summary>
        private static Brush _CheckerBrush;
        /// <summary>
        /// None of these theme slots has a key in _Map. A name lookup such as "ErrorBrush" throws
        /// KeyNotFoundException instead of returning one of these fields.
        /// </summary>
        private static Brush _ErrorBrush;
        private static Brush _DefaultErrorBackground;
        /// <summary>
        /// _AccentBrush and its Over, Pressed, Dark, P10 and P15 slots are separate fields with no
        /// link between them in this code. Replacing _AccentBrush leaves the others holding their
        /// own values.
        /// </summary>
        private static Brush _AccentBrush;
        private static Brush _AccentBrushOver;
        private static Brush _AccentBrushPressed;
        private static Brush _AccentBrushDark;
        private static Brush _SelectionBrush;
        private static Brush _AccentOverBrush;
        private static Brush _AccentBrushP10;
        private static Brush _AccentBrushP15;
        /// <summary>
        /// These black, white and grey slots are independent of the Grey and CoolGrey swatches.
        /// Assigning SwatchGrey900 does not change _BlackBrush or _DarkGreyBrush, and assigning
        /// those slots does not change any swatch.
        /// </summary>
        private static Brush _BlackBrush;
        private static Brush _WhiteBrush;
        private static Brush _OffWhiteBrush;
        private static Brush _LightGreyBrush;
        private static Brush _LighterGreyBrush;
        private static Brush _MidGreyBrush;
        private static Brush _DarkGreyBrush;
        private static Brush _MidBlackBrush;
        private static Brush _OffBlackBrush;
        private static Brush _BackgroundBrush;
        private static Brush _LightSep;
        private static Brush _LinkBrush;
        private static Brush _LinkOverBrush;
        private static Brush _DarkMouseOverBackground;
        private static Brush _FrostedBackground;
        private static Brush _ShadowBrush;
        /// <summary>
        /// Each control slot is its own field: normal, over, focus, disabled and read-only.
        /// Changing the disabled background, for example, leaves _ControlBackgroundBrush as it was.
        /// </summary>
        private static Brush _ControlBackgroundBrush;
        private static Brush _ControlForegroundBrush;
        private static Brush _ControlBorderBrush;
        private static Brush _ControlOverBorderBrush;
        private static Brush _ControlFocusBorderBrush;
        private static Brush _ControlDisabledForegroundBrush;
        private static Brush _ControlDisabledBorderBrush;
        private static Brush _ControlDisabledBackgroundBrush;
        private static Brush _ControlReadOnlyBackgroundBrush;
        private static Brush _ValidationBorderBrush;
        private static Brush _WarningForeground;
        private static Brush _OKForeground;
        private static Brush _SemiTransparentOverlay;
        /// <summary>
        /// The Metro slots pair a Light and a Dark field for Teal, Green, Blue, Purple, BlueGrey,
        /// Yellow, Orange and Red, then Grey. That makes 18 fields in all, counting _MetroDarkGrey
        /// declared below. None of them is tied to the swatch of the same hue.
        /// </summary>
        private static Brush _MetroLightTeal;
        private static Brush _MetroDarkTeal;
        private static Brush _MetroLightGreen;
        private static Brush _MetroDarkGreen;
        private static Brush _MetroLightBlue;
        private static Brush _MetroDarkBlue;
        private static Brush _MetroLightPurple;
        private static Brush _MetroDarkPurple;
        private static Brush _MetroLightBlueGrey;
        private static Brush _MetroDarkBlueGrey;
        private static Brush _MetroLightYellow;
        private static Brush _MetroDarkYellow;
        private static Brush _MetroLightOrange;
        private static Brush _MetroDarkOrange;
        private static Brush _MetroLightRed;
        private static Brush _MetroDarkRed;
        private static Brush _MetroLightGrey;

        /// <summary>
        /// Kept apart from the Metro light/dark pairs above it, but declared the same way.
        /// </summary>
        private static Brush _MetroDarkGrey;

        /// <summary>
        /// These are separate from the Metro and swatch groups, and this map does not list them.
        /// </summary>
        private static Brush _VSSelectionBlue;
        private static Brush _VSHoverBlue;
        private static Brush _VSOverBlue;
        private static Brush _VSLightBlue;

        /// <summary>
        /// Backing slots for the graded swatches, ten per hue from 900 to 000, in the same order as
        /// the map. A new grade or hue needs its slot here, its property, and its entry in the map;
        /// otherwise it cannot be looked up by name.
        /// </summary>
        private static Brush _SwatchRed900;
        /// <summary>
        /// Each field pairs with one property and one map key by dropping its prefixes:
        /// _SwatchRed800 backs SwatchRed800, which the map reaches under "Red800". While a field is
        /// null, the next read of its property builds the default, so setting a field back to null
        /// restores its default colour.
        /// </summary>
        private static Brush _SwatchRed800;
        private static Brush _SwatchRed700;
        private static Brush _SwatchRed600;
        private static Brush _SwatchRed500;
        private static Brush _SwatchRed400;
        private static Brush _SwatchRed300;
        private static Brush _SwatchRed200;
        private static Brush _SwatchRed100;
        private static Brush _SwatchRed000;

        /// <summary>
        /// Vivid rows follow the same ten grades as their plain hue above.
        /// </summary>
        private static Brush _SwatchRedVivid900;
        /// <summary>
        /// A lookup of "RedVivid800" and a lookup of "Red800" hit different entries and different
        /// fields. The map has no fallback from a Vivid name to its plain one.
        /// </summary>
        private static Brush _SwatchRedVivid800;
        private static Brush _SwatchRedVivid700;
        private static Brush _SwatchRedVivid600;
        private static Brush _SwatchRedVivid500;
        private static Brush _SwatchRedVivid400;
        private static Brush _SwatchRedVivid300;
        private static Brush _SwatchRedVivid200;
        private static Brush _SwatchRedVivid100;
        private static Brush _SwatchRedVivid000;

        /// <summary>
        /// Trace: _Map["ORANGE500"] matches the key "Orange500" under the ignore-case comparer. Its
        /// delegate reads SwatchOrange500, and that getter fills _SwatchOrange500 on the first
        /// call. A second lookup returns the cached brush without building it again.
        /// </summary>
        private static Brush _SwatchOrange900;
        private static Brush _SwatchOrange800;
        private static Brush _SwatchOrange700;
        private static Brush _SwatchOrange600;
        private static Brush _SwatchOrange500;
        private static Brush _SwatchOrange400;
        private static Brush _SwatchOrange300;
        private static Brush _SwatchOrange200;
        private static Brush _SwatchOrange100;
        private static Brush _SwatchOrange000;

        /// <summary>
        /// A name outside the ten grades, such as "OrangeVivid050", has no key, so the indexer
        /// throws KeyNotFoundException. TryGetValue returns false in that case.
        /// </summary>
        private static Brush _SwatchOrangeVivid900;
        private static Brush _SwatchOrangeVivid800;
        private static Brush _SwatchOrangeVivid700;
        private static Brush _SwatchOrangeVivid600;
        private static Brush _SwatchOrangeVivid500;
        private static Brush _SwatchOrangeVivid400;
        private static Brush _SwatchOrangeVivid300;
        private static Brush _SwatchOrangeVivid200;
        private static Brush _SwatchOrangeVivid100;
        private static Brush _SwatchOrangeVivid000;

        /// <summary>
        /// These fields have no initializer, so each starts as null and no swatch is built until
        /// its property is first read.
        /// </summary>
        private static Brush _SwatchYellow900;
        private static Brush _SwatchYellow800;
        private static Brush _SwatchYellow700;
        private static Brush _SwatchYellow600;
        private static Brush _SwatchYellow500;
        private static Brush _SwatchYellow400;
        private static Brush _SwatchYellow300;
        private static Brush _SwatchYellow200;
        private static Brush _SwatchYellow100;
        private static Brush _SwatchYellow000;

        /// <summary>
        /// The map holds exactly ten YellowVivid keys, one per field in this group. Every hue row
        /// in the map has ten keys, matching the ten fields of each group here.
        /// </summary>
        private static Brush _SwatchYellowVivid900;
        private static Brush _SwatchYellowVivid800;
        private static Brush _SwatchYellowVivid700;
        private static Brush _SwatchYellowVivid600;
        private static Brush _SwatchYellowVivid500;
        private static Brush _SwatchYellowVivid400;
        private static Brush _SwatchYellowVivid300;
        private static Brush _SwatchYellowVivid200;
        private static Brush _SwatchYellowVivid100;
        private static Brush _SwatchYellowVivid000;

        /// <summary>
        /// LimeGreen and Green are separate rows. A lookup of "Green500" never matches
        /// "LimeGreen500", because the dictionary compares whole keys, not prefixes or substrings.
        /// </summary>
        private static Brush _SwatchLimeGreen900;
        private static Brush _SwatchLimeGreen800;
        private static Brush _SwatchLimeGreen700;
        private static Brush _SwatchLimeGreen600;
        private static Brush _SwatchLimeGreen500;
        private static Brush _SwatchLimeGreen400;
        private static Brush _SwatchLimeGreen300;
        private static Brush _SwatchLimeGreen200;
        private static Brush _SwatchLimeGreen100;
        private static Brush _SwatchLimeGreen000;

        /// <summary>
        /// A brush assigned through SwatchLimeGreenVivid500 lands in its field here. The next
        /// _Map["LimeGreenVivid500"]() returns that brush, because the map stores the getter call
        /// rather than a snapshot.
        /// </summary>
        private static Brush _SwatchLimeGreenVivid900;
        private static Brush _SwatchLimeGreenVivid800;
        private static Brush _SwatchLimeGreenVivid700;
        private static Brush _SwatchLimeGreenVivid600;
        private static Brush _SwatchLimeGreenVivid500;
        private static Brush _SwatchLimeGreenVivid400;
        private static Brush _SwatchLimeGreenVivid300;
        private static Brush _SwatchLimeGreenVivid200;
        private static Brush _SwatchLimeGreenVivid100;
        private static Brush _SwatchLimeGreenVivid000;

        /// <summary>
        /// Reading one swatch caches only that brush. Building Green500 leaves Green400 and every
        /// other field null until each is read.
        /// </summary>
        private static Brush _SwatchGreen900;
        private static Brush _SwatchGreen800;
        private static Brush _SwatchGreen700;
        private static Brush _SwatchGreen600;
        private static Brush _SwatchGreen500;
        private static Brush _SwatchGreen400;
        private static Brush _SwatchGreen300;
        private static Brush _SwatchGreen200;
        private static Brush _SwatchGreen100;
        private static Brush _SwatchGreen000;

        /// <summary>
        /// Assigning null through a setter sets the field back to null. The next read then builds a
        /// new default instance, a different object from the one handed out before, so reference
        /// comparisons against the old instance fail.
        /// </summary>
        private static Brush _SwatchGreenVivid900;
        private static Brush _SwatchGreenVivid800;
        private static Brush _SwatchGreenVivid700;
        private static Brush _SwatchGreenVivid600;
        private static Brush _SwatchGreenVivid500;
        private static Brush _SwatchGreenVivid400;
        private static Brush _SwatchGreenVivid300;
        private static Brush _SwatchGreenVivid200;
        private static Brush _SwatchGreenVivid100;
        private static Brush _SwatchGreenVivid000;

        /// <summary>
        /// These fields are unrelated to _MetroLightTeal and _MetroDarkTeal. Changing SwatchTeal500
        /// changes neither Metro slot.
        /// </summary>
        private static Brush _SwatchTeal900;
        private static Brush _SwatchTeal800;
        private static Brush _SwatchTeal700;
        private static Brush _SwatchTeal600;
        private static Brush _SwatchTeal500;
        private static Brush _SwatchTeal400;
        private static Brush _SwatchTeal300;
        private static Brush _SwatchTeal200;
        private static Brush _SwatchTeal100;
        private static Brush _SwatchTeal000;

        /// <summary>
        /// The TealVivid keys follow the plain Teal keys in the map. A lookup of "tealvivid300" or
        /// "TEALVIVID300" reaches _SwatchTealVivid300 through SwatchTealVivid300.
        /// </summary>
        private static Brush _SwatchTealVivid900;
        private static Brush _SwatchTealVivid800;
        private static Brush _SwatchTealVivid700;
        private static Brush _SwatchTealVivid600;
        private static Brush _SwatchTealVivid500;
        private static Brush _SwatchTealVivid400;
        private static Brush _SwatchTealVivid300;
        private static Brush _SwatchTealVivid200;
        private static Brush _SwatchTealVivid100;
        private static Brush _SwatchTealVivid000;

        /// <summary>
        /// The trailing digits are part of the key text. "cyan000" reaches _SwatchCyan000, but
        /// "Cyan0" matches nothing and throws on the indexer.
        /// </summary>
        private static Brush _SwatchCyan900;
        private static Brush _SwatchCyan800;
        private static Brush _SwatchCyan700;
        private static Brush _SwatchCyan600;
        private static Brush _SwatchCyan500;
        private static Brush _SwatchCyan400;
        private static Brush _SwatchCyan300;
        private static Brush _SwatchCyan200;
        private static Brush _SwatchCyan100;
        private static Brush _SwatchCyan000;

        private static Brush _SwatchCyanVivid900;
        private static Brush _SwatchCyanVivid800;
        private static Brush _SwatchCyanVivid700;
        private static Brush _SwatchCyanVivid600;
        private static Brush _SwatchCyanVivid500;
        private static Brush _SwatchCyanVivid400;
        private static Brush _SwatchCyanVivid300;
        private static Brush _SwatchCyanVivid200;
        private static Brush _SwatchCyanVivid100;
        private static Brush _SwatchCyanVivid000;

        /// <summary>
        /// "lightblue500" matches the key "LightBlue500", while "light blue 500" does not. The
        /// comparer ignores case only, not spaces.
        /// </summary>
        private static Brush _SwatchLightBlue900;
        private static Brush _SwatchLightBlue800;
        private static Brush _SwatchLightBlue700;
        private static Brush _SwatchLightBlue600;
        private static Brush _SwatchLightBlue500;
        private static Brush _SwatchLightBlue400;
        private static Brush _SwatchLightBlue300;
        private static Brush _SwatchLightBlue200;
        private static Brush _SwatchLightBlue100;
        private static Brush _SwatchLightBlue000;

        private static Brush _SwatchLightBlueVivid900;
        private static Brush _SwatchLightBlueVivid800;
        private static Brush _SwatchLightBlueVivid700;
        private static Brush _SwatchLightBlueVivid600;
        private static Brush _SwatchLightBlueVivid500;
        private static Brush _SwatchLightBlueVivid400;
        private static Brush _SwatchLightBlueVivid300;
        private static Brush _SwatchLightBlueVivid200;
        private static Brush _SwatchLightBlueVivid100;
        private static Brush _SwatchLightBlueVivid000;

        /// <summary>
        /// Blue, LightBlue and BlueGrey have distinct keys and fields. "Blue500" reaches only
        /// _SwatchBlue500.
        /// </summary>
        private static Brush _SwatchBlue900;
        private static Brush _SwatchBlue800;
        private static Brush _SwatchBlue700;
        private static Brush _SwatchBlue600;
        private static Brush _SwatchBlue500;
        private static Brush _SwatchBlue400;
        private static Brush _SwatchBlue300;
        private static Brush _SwatchBlue200;
        private static Brush _SwatchBlue100;
        private static Brush _SwatchBlue000;

        private static Brush _SwatchBlueVivid900;
        private static Brush _SwatchBlueVivid800;
        private static Brush _SwatchBlueVivid700;
        private static Brush _SwatchBlueVivid600;
        private static Brush _SwatchBlueVivid500;
        private static Brush _SwatchBlueVivid400;
        private static Brush _SwatchBlueVivid300;
        private static Brush _SwatchBlueVivid200;
        private static Brush _SwatchBlueVivid100;
        private static Brush _SwatchBlueVivid000;

        /// <summary>
        /// The map compares keys with invariant-culture rules, so case folding does not change with
        /// the current culture. For example, "INDIGO500" still matches "Indigo500" when the current
        /// culture treats dotted and dotless i differently.
        /// </summary>
        private static Brush _SwatchIndigo900;
        private static Brush _SwatchIndigo800;
        private static Brush _SwatchIndigo700;
        private static Brush _SwatchIndigo600;
        private static Brush _SwatchIndigo500;
        private static Brush _SwatchIndigo400;
        private static Brush _SwatchIndigo300;
        private static Brush _SwatchIndigo200;
        private static Brush _SwatchIndigo100;
        private static Brush _SwatchIndigo000;

        private static Brush _SwatchIndigoVivid900;
        private static Brush _SwatchIndigoVivid800;
        private static Brush _SwatchIndigoVivid700;
        private static Brush _SwatchIndigoVivid600;
        private static Brush _SwatchIndigoVivid500;
        private static Brush _SwatchIndigoVivid400;
        private static Brush _SwatchIndigoVivid300;
        private static Brush _SwatchIndigoVivid200;
        private static Brush _SwatchIndigoVivid100;
        private static Brush _SwatchIndigoVivid000;

        /// <summary>
        /// A Purple field with no property would never be read. A property with no map entry can
        /// still be read directly, but it cannot be reached by name.
        /// </summary>
        private static Brush _SwatchPurple900;
        private static Brush _SwatchPurple800;
        private static Brush _SwatchPurple700;
        private static Brush _SwatchPurple600;
        private static Brush _SwatchPurple500;
        private static Brush _SwatchPurple400;
        private static Brush _SwatchPurple300;
        private static Brush _SwatchPurple200;
        private static Brush _SwatchPurple100;
        private static Brush _SwatchPurple000;

        private static Brush _SwatchPurpleVivid900;
        private static Brush _SwatchPurpleVivid800;
        private static Brush _SwatchPurpleVivid700;
        private static Brush _SwatchPurpleVivid600;
        private static Brush _SwatchPurpleVivid500;
        private static Brush _SwatchPurpleVivid400;
        private static Brush _SwatchPurpleVivid300;
        private static Brush _SwatchPurpleVivid200;
        private static Brush _SwatchPurpleVivid100;
        private static Brush _SwatchPurpleVivid000;

        /// <summary>
        /// SwatchMagenta100 and SwatchMagenta000 in Brushes.Swatches.cs fill _SwatchMagenta100 and
        /// _SwatchMagenta000 from "#ECBDF2" and "#F5E1F7" on first read.
        /// </summary>
        private static Brush _SwatchMagenta900;
        private static Brush _SwatchMagenta800;
        private static Brush _SwatchMagenta700;
        private static Brush _SwatchMagenta600;
        private static Brush _SwatchMagenta500;
        private static Brush _SwatchMagenta400;
        private static Brush _SwatchMagenta300;
        private static Brush _SwatchMagenta200;
        private static Brush _SwatchMagenta100;
        private static Brush _SwatchMagenta000;

        /// <summary>
        /// Brushes.Swatches.cs defines all ten MagentaVivid getters, and each fills one field here.
        /// For example, SwatchMagentaVivid500 stores the brush built from "#E019D0" in
        /// _SwatchMagentaVivid500.
        /// </summary>
        private static Brush _SwatchMagentaVivid900;
        private static Brush _SwatchMagentaVivid800;
        private static Brush _SwatchMagentaVivid700;
        private static Brush _SwatchMagentaVivid600;
        private static Brush _SwatchMagentaVivid500;
        private static Brush _SwatchMagentaVivid400;
        private static Brush _SwatchMagentaVivid300;
        private static Brush _SwatchMagentaVivid200;
        private static Brush _SwatchMagentaVivid100;
        private static Brush _SwatchMagentaVivid000;

        /// <summary>
        /// The Pink getters in Brushes.Swatches.cs fill these fields. SwatchPink900 stores the
        /// brush from "#5C0B33" here on first read and returns that same instance until it is
        /// replaced.
        /// </summary>
        private static Brush _SwatchPink900;
        private static Brush _SwatchPink800;
        private static Brush _SwatchPink700;
        private static Brush _SwatchPink600;
        private static Brush _SwatchPink500;
        private static Brush _SwatchPink400;
        private static Brush _SwatchPink300;
        private static Brush _SwatchPink200;
        private static Brush _SwatchPink100;
        private static Brush _SwatchPink000;

        /// <summary>
        /// The PinkVivid keys in the map are "PinkVivid900" through "PinkVivid000". Each one
        /// reaches the field of the same grade here through its property.
        /// </summary>
        private static Brush _SwatchPinkVivid900;
        private static Brush _SwatchPinkVivid800;
        private static Brush _SwatchPinkVivid700;
        private static Brush _SwatchPinkVivid600;
        private static Brush _SwatchPinkVivid500;
        private static Brush _SwatchPinkVivid400;
        private static Brush _SwatchPinkVivid300;
        private static Brush _SwatchPinkVivid200;
        private static Brush _SwatchPinkVivid100;
        private static Brush _SwatchPinkVivid000;

        /// <summary>
        /// The four grey families sit together here and have no Vivid rows, matching the map.
        /// </summary>
        private static Brush _SwatchBlueGrey900;
        /// <summary>
        /// Replacing SwatchBlueGrey800 changes only this field. CoolGrey800 and Grey800 keep their
        /// own brushes.
        /// </summary>
        private static Brush _SwatchBlueGrey800;
        private static Brush _SwatchBlueGrey700;
        private static Brush _SwatchBlueGrey600;
        private static Brush _SwatchBlueGrey500;
        private static Brush _SwatchBlueGrey400;
        private static Brush _SwatchBlueGrey300;
        private static Brush _SwatchBlueGrey200;
        private static Brush _SwatchBlueGrey100;
        private static Brush _SwatchBlueGrey000;

        private static Brush _SwatchCoolGrey900;
        private static Brush _SwatchCoolGrey800;
        private static Brush _SwatchCoolGrey700;
        private static Brush _SwatchCoolGrey600;
        private static Brush _SwatchCoolGrey500;
        private static Brush _SwatchCoolGrey400;
        private static Brush _SwatchCoolGrey300;
        private static Brush _SwatchCoolGrey200;
        private static Brush _SwatchCoolGrey100;
        private static Brush _SwatchCoolGrey000;

        /// <summary>
        /// The Grey swatches are separate from the _DarkGreyBrush, _MidGreyBrush and
        /// _LightGreyBrush theme slots. Setting a swatch never fills one of those slots.
        /// </summary>
        private static Brush _SwatchGrey900;
        private static Brush _SwatchGrey800;
        private static Brush _SwatchGrey700;
        private static Brush _SwatchGrey600;
        private static Brush _SwatchGrey500;
        private static Brush _SwatchGrey400;
        private static Brush _SwatchGrey300;
        private static Brush _SwatchGrey200;
        private static Brush _SwatchGrey100;
        private static Brush _SwatchGrey000;

        /// <summary>
        /// WarmGrey is the last row in the map, but dictionary lookup does not depend on row order.
        /// "WarmGrey000" and "Red900" are found the same way.
        /// </summary>
        private static Brush _SwatchWarmGrey900;
        private static Brush _SwatchWarmGrey800;
        private static Brush _SwatchWarmGrey700;
        private static Brush _SwatchWarmGrey600;
        private static Brush _SwatchWarmGrey500;
        private static Brush _SwatchWarmGrey400;
        private static Brush _SwatchWarmGrey300;
        private static Brush _SwatchWarmGrey200;
        private static Brush _SwatchWarmGrey100;
        private static Brush _SwatchWarmGrey000;
        /// <summary>
        /// Backs ErrorAlt, which builds from "#900" on first read. It has no map key, so it is
        /// reached only through that property, and only Brushes members can replace it.
        /// </summary>
        private static Brush _ErrorAlt;
    }
}
