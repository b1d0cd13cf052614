/*
 * Declares the magenta, pink and grey swatch brushes and ErrorAlt as static properties of the
 * shared Brushes class. Each getter here builds its brush from a hex string through CreateBrush on
 * first read and caches it in a backing field declared in Brushes.cs. The name map _Map in
 * Brushes.cs reaches these getters through lambdas, so a lookup by name builds the same lazy brush
 * and returns any brush that was assigned instead. No getter reads another, so reads can come in
 * any order.
 */
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Styles
{
    public sealed partial class Brushes
    {
        #region COLORS
        #region MAGENTA

        /// <summary>
        /// Every swatch below follows the same rule: the default colour is built on first read and
        /// cached, a public setter can replace it, and null restores the default.
        /// </summary>
        public static Brush SwatchMagenta100
        {
            // Each swatch getter builds its brush only when the backing field is null, then caches
            // it. Later reads return the same instance until the setter replaces it. Example: the
            // first read of SwatchMagenta100 creates a brush from "#ECBDF2", and every read after
            // that returns that same object.
            get => _SwatchMagenta100 ?? (_SwatchMagenta100 = CreateBrush("#ECBDF2"));
            // Assigning a new brush here changes what every later read returns, including the
            // aliases further down that forward to this property. Assigning null does not leave
            // the property empty: the next read rebuilds the default from "#ECBDF2". Code that
            // already read and stored the old instance keeps using it.
            set => _SwatchMagenta100 = value;
        }

        /// <summary>
        /// Reached by name as "Magenta000" through _Map. The map's lambda calls this getter, so a
        /// lookup returns the same cached instance as a direct read. The string reads as red 0xF5 =
        /// 245, green 0xE1 = 225, blue 0xF7 = 247.
        /// </summary>
        public static Brush SwatchMagenta000
        {
            get => _SwatchMagenta000 ?? (_SwatchMagenta000 = CreateBrush("#F5E1F7"));
            set => _SwatchMagenta000 = value;
        }

        /// <summary>
        /// The Vivid rows reuse the plain rows' grade numbers but have their own backing fields and
        /// map keys, so replacing SwatchMagentaVivid900 leaves SwatchMagenta900 untouched.
        /// "#6E0560" gives red 110, green 5, blue 96.
        /// </summary>
        public static Brush SwatchMagentaVivid900
        {
            get => _SwatchMagentaVivid900 ?? (_SwatchMagentaVivid900 = CreateBrush("#6E0560"));
            set => _SwatchMagentaVivid900 = value;
        }

        public static Brush SwatchMagentaVivid800
        {
            // The backing field is static, so one brush instance serves every element in the
            // application that reads this property. Setting it changes later reads everywhere, not
            // just in one window.
            get => _SwatchMagentaVivid800 ?? (_SwatchMagentaVivid800 = CreateBrush("#960888"));
            set => _SwatchMagentaVivid800 = value;
        }

        public static Brush SwatchMagentaVivid700
        {
            get => _SwatchMagentaVivid700 ?? (_SwatchMagentaVivid700 = CreateBrush("#B30BA3"));
            set => _SwatchMagentaVivid700 = value;
        }

        public static Brush SwatchMagentaVivid600
        {
            get => _SwatchMagentaVivid600 ?? (_SwatchMagentaVivid600 = CreateBrush("#CB10B8"));
            set => _SwatchMagentaVivid600 = value;
        }

        public static Brush SwatchMagentaVivid500
        {
            // A name lookup of "magentavivid500" or "MAGENTAVIVID500" reaches this getter because
            // the map ignores case. "SwatchMagentaVivid500" does not, because the map's keys carry
            // no Swatch prefix.
            get => _SwatchMagentaVivid500 ?? (_SwatchMagentaVivid500 = CreateBrush("#E019D0"));
            set => _SwatchMagentaVivid500 = value;
        }

        public static Brush SwatchMagentaVivid400
        {
            get => _SwatchMagentaVivid400 ?? (_SwatchMagentaVivid400 = CreateBrush("#ED47ED"));
            set => _SwatchMagentaVivid400 = value;
        }

        public static Brush SwatchMagentaVivid300
        {
            get => _SwatchMagentaVivid300 ?? (_SwatchMagentaVivid300 = CreateBrush("#F368FC"));
            set => _SwatchMagentaVivid300 = value;
        }

        public static Brush SwatchMagentaVivid200
        {
            get => _SwatchMagentaVivid200 ?? (_SwatchMagentaVivid200 = CreateBrush("#F48FFF"));
            set => _SwatchMagentaVivid200 = value;
        }

        public static Brush SwatchMagentaVivid100
        {
            get => _SwatchMagentaVivid100 ?? (_SwatchMagentaVivid100 = CreateBrush("#F8C4FE"));
            set => _SwatchMagentaVivid100 = value;
        }

        /// <summary>
        /// Last of the MagentaVivid row. Its channels are 253, 235, 255, against 110, 5, 96 for
        /// MagentaVivid900 at the other end of the row.
        /// </summary>
        public static Brush SwatchMagentaVivid000
        {
            get => _SwatchMagentaVivid000 ?? (_SwatchMagentaVivid000 = CreateBrush("#FDEBFF"));
            set => _SwatchMagentaVivid000 = value;
        }


        #endregion


        #region PINK

        /// <summary>
        /// Pink900 decodes to red 0x5C = 92, green 0x0B = 11, blue 0x33 = 51. Its map key is
        /// "Pink900", which stays distinct from "PinkVivid900" below even though both use the same
        /// grade number.
        /// </summary>
        public static Brush SwatchPink900
        {
            get => _SwatchPink900 ?? (_SwatchPink900 = CreateBrush("#5C0B33"));
            set => _SwatchPink900 = value;
        }

        public static Brush SwatchPink800
        {
            get => _SwatchPink800 ?? (_SwatchPink800 = CreateBrush("#781244"));
            set => _SwatchPink800 = value;
        }

        public static Brush SwatchPink700
        {
            get => _SwatchPink700 ?? (_SwatchPink700 = CreateBrush("#9B1B5A"));
            set => _SwatchPink700 = value;
        }

        public static Brush SwatchPink600
        {
            get => _SwatchPink600 ?? (_SwatchPink600 = CreateBrush("#AD2167"));
            set => _SwatchPink600 = value;
        }

        public static Brush SwatchPink500
        {
            // After SwatchPink500 is set to some brush b, _Map["pink500"]() returns b. The map
            // stores a delegate that reads this property on each call, not the brush value itself.
            get => _SwatchPink500 ?? (_SwatchPink500 = CreateBrush("#C42D78"));
            set => _SwatchPink500 = value;
        }

        public static Brush SwatchPink400
        {
            get => _SwatchPink400 ?? (_SwatchPink400 = CreateBrush("#DA4A91"));
            set => _SwatchPink400 = value;
        }

        public static Brush SwatchPink300
        {
            get => _SwatchPink300 ?? (_SwatchPink300 = CreateBrush("#E668A7"));
            set => _SwatchPink300 = value;
        }

        public static Brush SwatchPink200
        {
            get => _SwatchPink200 ?? (_SwatchPink200 = CreateBrush("#F191C1"));
            set => _SwatchPink200 = value;
        }

        public static Brush SwatchPink100
        {
            get => _SwatchPink100 ?? (_SwatchPink100 = CreateBrush("#FAB8D9"));
            set => _SwatchPink100 = value;
        }

        public static Brush SwatchPink000
        {
            get => _SwatchPink000 ?? (_SwatchPink000 = CreateBrush("#FFE0F0"));
            set => _SwatchPink000 = value;
        }


        /// <summary>
        /// Assigning a brush here before any read means the default from "#620042" (98, 0, 66) is
        /// never built, because the getter calls CreateBrush only while the field is null.
        /// </summary>
        public static Brush SwatchPinkVivid900
        {
            get => _SwatchPinkVivid900 ?? (_SwatchPinkVivid900 = CreateBrush("#620042"));
            set => _SwatchPinkVivid900 = value;
        }

        public static Brush SwatchPinkVivid800
        {
            get => _SwatchPinkVivid800 ?? (_SwatchPinkVivid800 = CreateBrush("#870557"));
            set => _SwatchPinkVivid800 = value;
        }

        public static Brush SwatchPinkVivid700
        {
            get => _SwatchPinkVivid700 ?? (_SwatchPinkVivid700 = CreateBrush("#A30664"));
            set => _SwatchPinkVivid700 = value;
        }

        public static Brush SwatchPinkVivid600
        {
            get => _SwatchPinkVivid600 ?? (_SwatchPinkVivid600 = CreateBrush("#BC0A6F"));
            set => _SwatchPinkVivid600 = value;
        }

        public static Brush SwatchPinkVivid500
        {
            get => _SwatchPinkVivid500 ?? (_SwatchPinkVivid500 = CreateBrush("#DA127D"));
            set => _SwatchPinkVivid500 = value;
        }

        public static Brush SwatchPinkVivid400
        {
            get => _SwatchPinkVivid400 ?? (_SwatchPinkVivid400 = CreateBrush("#E8368F"));
            set => _SwatchPinkVivid400 = value;
        }

        public static Brush SwatchPinkVivid300
        {
            get => _SwatchPinkVivid300 ?? (_SwatchPinkVivid300 = CreateBrush("#F364A2"));
            set => _SwatchPinkVivid300 = value;
        }

        public static Brush SwatchPinkVivid200
        {
            get => _SwatchPinkVivid200 ?? (_SwatchPinkVivid200 = CreateBrush("#FF8CBA"));
            set => _SwatchPinkVivid200 = value;
        }

        public static Brush SwatchPinkVivid100
        {
            get => _SwatchPinkVivid100 ?? (_SwatchPinkVivid100 = CreateBrush("#FFB8D2"));
            set => _SwatchPinkVivid100 = value;
        }

        public static Brush SwatchPinkVivid000
        {
            get => _SwatchPinkVivid000 ?? (_SwatchPinkVivid000 = CreateBrush("#FFE3EC"));
            set => _SwatchPinkVivid000 = value;
        }


        #endregion


        #region BLUEGREY

        /// <summary>
        /// BlueGrey900 decodes to 16, 42, 67, with blue the largest channel. It has its own backing
        /// field and map key, separate from the CoolGrey and Grey rows.
        /// </summary>
        public static Brush SwatchBlueGrey900
        {
            get => _SwatchBlueGrey900 ?? (_SwatchBlueGrey900 = CreateBrush("#102A43"));
            set => _SwatchBlueGrey900 = value;
        }

        public static Brush SwatchBlueGrey800
        {
            get => _SwatchBlueGrey800 ?? (_SwatchBlueGrey800 = CreateBrush("#243B53"));
            set => _SwatchBlueGrey800 = value;
        }

        public static Brush SwatchBlueGrey700
        {
            get => _SwatchBlueGrey700 ?? (_SwatchBlueGrey700 = CreateBrush("#334E68"));
            set => _SwatchBlueGrey700 = value;
        }

        public static Brush SwatchBlueGrey600
        {
            get => _SwatchBlueGrey600 ?? (_SwatchBlueGrey600 = CreateBrush("#486581"));
            set => _SwatchBlueGrey600 = value;
        }

        public static Brush SwatchBlueGrey500
        {
            get => _SwatchBlueGrey500 ?? (_SwatchBlueGrey500 = CreateBrush("#627D98"));
            set => _SwatchBlueGrey500 = value;
        }

        public static Brush SwatchBlueGrey400
        {
            get => _SwatchBlueGrey400 ?? (_SwatchBlueGrey400 = CreateBrush("#829AB1"));
            set => _SwatchBlueGrey400 = value;
        }

        public static Brush SwatchBlueGrey300
        {
            get => _SwatchBlueGrey300 ?? (_SwatchBlueGrey300 = CreateBrush("#9FB3C8"));
            set => _SwatchBlueGrey300 = value;
        }

        public static Brush SwatchBlueGrey200
        {
            get => _SwatchBlueGrey200 ?? (_SwatchBlueGrey200 = CreateBrush("#BCCCDC"));
            set => _SwatchBlueGrey200 = value;
        }

        public static Brush SwatchBlueGrey100
        {
            get => _SwatchBlueGrey100 ?? (_SwatchBlueGrey100 = CreateBrush("#D9E2EC"));
            set => _SwatchBlueGrey100 = value;
        }

        /// <summary>
        /// Reading BlueGrey000 builds only this one brush. The other BlueGrey grades stay unbuilt
        /// until each is read.
        /// </summary>
        public static Brush SwatchBlueGrey000
        {
            get => _SwatchBlueGrey000 ?? (_SwatchBlueGrey000 = CreateBrush("#F0F4F8"));
            set => _SwatchBlueGrey000 = value;
        }


        /// <summary>
        /// CoolGrey sits inside the BLUEGREY region, but it has its own fields and map keys under
        /// "CoolGrey". "#1F2933" gives 31, 41, 51.
        /// </summary>
        public static Brush SwatchCoolGrey900
        {
            get => _SwatchCoolGrey900 ?? (_SwatchCoolGrey900 = CreateBrush("#1F2933"));
            set => _SwatchCoolGrey900 = value;
        }

        public static Brush SwatchCoolGrey800
        {
            get => _SwatchCoolGrey800 ?? (_SwatchCoolGrey800 = CreateBrush("#323F4B"));
            set => _SwatchCoolGrey800 = value;
        }

        public static Brush SwatchCoolGrey700
        {
            get => _SwatchCoolGrey700 ?? (_SwatchCoolGrey700 = CreateBrush("#3E4C59"));
            set => _SwatchCoolGrey700 = value;
        }

        public static Brush SwatchCoolGrey600
        {
            get => _SwatchCoolGrey600 ?? (_SwatchCoolGrey600 = CreateBrush("#52606D"));
            set => _SwatchCoolGrey600 = value;
        }

        public static Brush SwatchCoolGrey500
        {
            get => _SwatchCoolGrey500 ?? (_SwatchCoolGrey500 = CreateBrush("#616E7C"));
            set => _SwatchCoolGrey500 = value;
        }

        public static Brush SwatchCoolGrey400
        {
            get => _SwatchCoolGrey400 ?? (_SwatchCoolGrey400 = CreateBrush("#7B8794"));
            set => _SwatchCoolGrey400 = value;
        }

        public static Brush SwatchCoolGrey300
        {
            get => _SwatchCoolGrey300 ?? (_SwatchCoolGrey300 = CreateBrush("#9AA5B1"));
            set => _SwatchCoolGrey300 = value;
        }

        public static Brush SwatchCoolGrey200
        {
            get => _SwatchCoolGrey200 ?? (_SwatchCoolGrey200 = CreateBrush("#CBD2D9"));
            set => _SwatchCoolGrey200 = value;
        }

        public static Brush SwatchCoolGrey100
        {
            get => _SwatchCoolGrey100 ?? (_SwatchCoolGrey100 = CreateBrush("#E4E7EB"));
            set => _SwatchCoolGrey100 = value;
        }

        public static Brush SwatchCoolGrey000
        {
            get => _SwatchCoolGrey000 ?? (_SwatchCoolGrey000 = CreateBrush("#F5F7FA"));
            set => _SwatchCoolGrey000 = value;
        }


        #endregion


        #region GREY

        /// <summary>
        /// Each Grey string repeats one byte for all three channels, so "#222222" is 34, 34, 34.
        /// Down the row the value rises from 34 at Grey900 to 247 ("#F7F7F7") at Grey000.
        /// </summary>
        public static Brush SwatchGrey900
        {
            get => _SwatchGrey900 ?? (_SwatchGrey900 = CreateBrush("#222222"));
            set => _SwatchGrey900 = value;
        }

        public static Brush SwatchGrey800
        {
            get => _SwatchGrey800 ?? (_SwatchGrey800 = CreateBrush("#3B3B3B"));
            set => _SwatchGrey800 = value;
        }

        public static Brush SwatchGrey700
        {
            get => _SwatchGrey700 ?? (_SwatchGrey700 = CreateBrush("#515151"));
            set => _SwatchGrey700 = value;
        }

        public static Brush SwatchGrey600
        {
            get => _SwatchGrey600 ?? (_SwatchGrey600 = CreateBrush("#626262"));
            set => _SwatchGrey600 = value;
        }

        public static Brush SwatchGrey500
        {
            get => _SwatchGrey500 ?? (_SwatchGrey500 = CreateBrush("#7E7E7E"));
            set => _SwatchGrey500 = value;
        }

        public static Brush SwatchGrey400
        {
            get => _SwatchGrey400 ?? (_SwatchGrey400 = CreateBrush("#9E9E9E"));
            set => _SwatchGrey400 = value;
        }

        public static Brush SwatchGrey300
        {
            get => _SwatchGrey300 ?? (_SwatchGrey300 = CreateBrush("#B1B1B1"));
            set => _SwatchGrey300 = value;
        }

        public static Brush SwatchGrey200
        {
            get => _SwatchGrey200 ?? (_SwatchGrey200 = CreateBrush("#CFCFCF"));
            set => _SwatchGrey200 = value;
        }

        public static Brush SwatchGrey100
        {
            get => _SwatchGrey100 ?? (_SwatchGrey100 = CreateBrush("#E1E1E1"));
            set => _SwatchGrey100 = value;
        }

        public static Brush SwatchGrey000
        {
            get => _SwatchGrey000 ?? (_SwatchGrey000 = CreateBrush("#F7F7F7"));
            set => _SwatchGrey000 = value;
        }


        /// <summary>
        /// Every WarmGrey string in this row has red above green above blue. For example, "#27241D"
        /// gives 39, 36, 29 and Grey000's neighbour "#FAF9F7" gives 250, 249, 247.
        /// </summary>
        public static Brush SwatchWarmGrey900
        {
            get => _SwatchWarmGrey900 ?? (_SwatchWarmGrey900 = CreateBrush("#27241D"));
            set => _SwatchWarmGrey900 = value;
        }

        public static Brush SwatchWarmGrey800
        {
            get => _SwatchWarmGrey800 ?? (_SwatchWarmGrey800 = CreateBrush("#423D33"));
            set => _SwatchWarmGrey800 = value;
        }

        public static Brush SwatchWarmGrey700
        {
            get => _SwatchWarmGrey700 ?? (_SwatchWarmGrey700 = CreateBrush("#504A40"));
            set => _SwatchWarmGrey700 = value;
        }

        public static Brush SwatchWarmGrey600
        {
            get => _SwatchWarmGrey600 ?? (_SwatchWarmGrey600 = CreateBrush("#625D52"));
            set => _SwatchWarmGrey600 = value;
        }

        public static Brush SwatchWarmGrey500
        {
            get => _SwatchWarmGrey500 ?? (_SwatchWarmGrey500 = CreateBrush("#857F72"));
            set => _SwatchWarmGrey500 = value;
        }

        public static Brush SwatchWarmGrey400
        {
            get => _SwatchWarmGrey400 ?? (_SwatchWarmGrey400 = CreateBrush("#A39E93"));
            set => _SwatchWarmGrey400 = value;
        }

        public static Brush SwatchWarmGrey300
        {
            get => _SwatchWarmGrey300 ?? (_SwatchWarmGrey300 = CreateBrush("#B8B2A7"));
            set => _SwatchWarmGrey300 = value;
        }

        public static Brush SwatchWarmGrey200
        {
            get => _SwatchWarmGrey200 ?? (_SwatchWarmGrey200 = CreateBrush("#D3CEC4"));
            set => _SwatchWarmGrey200 = value;
        }

        public static Brush SwatchWarmGrey100
        {
            get => _SwatchWarmGrey100 ?? (_SwatchWarmGrey100 = CreateBrush("#E8E6E1"));
            set => _SwatchWarmGrey100 = value;
        }

        public static Brush SwatchWarmGrey000
        {
            get => _SwatchWarmGrey000 ?? (_SwatchWarmGrey000 = CreateBrush("#FAF9F7"));
            set => _SwatchWarmGrey000 = value;
        }


        #endregion
        #endregion


        #region New Colors
        #region Red
        /// <summary>
        /// ErrorAlt caches the same way as the swatches, but its setter is private, so only members
        /// of this partial class can replace it. Setting it to null inside the class makes the next
        /// read rebuild the default.
        /// </summary>
        public static Brush ErrorAlt
        {
            // "#900" is the three-digit hex shorthand: each digit is doubled, so it gives the same
            // colour as "#990000".
            get => _ErrorAlt ?? (_ErrorAlt = CreateBrush("#900"));
            // ErrorAlt has no entry in _Map, so a lookup of "ErrorAlt" throws
            // KeyNotFoundException. The property getter is the only way to reach this brush.
            private set => _ErrorAlt = value;
        }
        #endregion
        #endregion
    }
}
