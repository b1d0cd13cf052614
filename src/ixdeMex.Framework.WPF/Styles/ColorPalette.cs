/*
 * Holds a two-ramp brush palette as static properties: ten Primary steps from 900 down to 000 that
 * default to the matching SwatchBlue brushes, and ten Neutral steps that default to the matching
 * SwatchGrey brushes. Each property keeps its own static backing field, filled from the default
 * swatch on the first read that finds it null. Assigning a property replaces the cached brush for
 * all later reads. Code that read the property earlier keeps the brush it already got, so
 * overrides have to be set before callers fetch the brushes.
 */
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Styles
{
    /// <summary>
    /// All state is static and shared across the process, and the class declares no instance
    /// members, so every caller sees the same palette.
    /// </summary>
    public sealed class ColorPalette
    {
        /// <summary>
        /// Null here means no brush has been chosen yet, or that a caller assigned null; either way
        /// the getter falls back to SwatchBlue900.
        /// </summary>
        static Brush _Primary900;
        public static Brush Primary900
        {
            get
            {
                // The default is looked up only when a read finds the field null, so a value
                // assigned before the first read means the swatch default is never stored.
                if (_Primary900 == null)
                {
                    _Primary900 = Brushes.SwatchBlue900;
                }
                return _Primary900;
            }
            set
            {
                // Any brush is accepted, including null. For example, setting Primary900 to null
                // and then reading it yields SwatchBlue900 again, because the getter's null check
                // refills the field.
                _Primary900 = value;
            }
        }

        static Brush _Primary800;
        public static Brush Primary800
        {
            get
            {
                if (_Primary800 == null)
                {
                    _Primary800 = Brushes.SwatchBlue800;
                }
                return _Primary800;
            }
            set
            {
                _Primary800 = value;
            }
        }

        /// <summary>
        /// Every Primary step follows the same pattern as Primary900: a lazy default from the
        /// same-numbered SwatchBlue brush, overridable through the setter.
        /// </summary>
        static Brush _Primary700;
        public static Brush Primary700
        {
            get
            {
                if (_Primary700 == null)
                {
                    _Primary700 = Brushes.SwatchBlue700;
                }
                return _Primary700;
            }
            set
            {
                _Primary700 = value;
            }
        }

        static Brush _Primary600;
        public static Brush Primary600
        {
            get
            {
                if (_Primary600 == null)
                {
                    _Primary600 = Brushes.SwatchBlue600;
                }
                return _Primary600;
            }
            set
            {
                _Primary600 = value;
            }
        }

        /// <summary>
        /// Primary500 sits in the middle of the ramp; like its neighbours, replacing it after
        /// callers have read it does not change the brush those callers already hold, since they
        /// keep the earlier reference.
        /// </summary>
        static Brush _Primary500;
        public static Brush Primary500
        {
            get
            {
                if (_Primary500 == null)
                {
                    _Primary500 = Brushes.SwatchBlue500;
                }
                return _Primary500;
            }
            set
            {
                _Primary500 = value;
            }
        }

        static Brush _Primary400;
        public static Brush Primary400
        {
            get
            {
                if (_Primary400 == null)
                {
                    _Primary400 = Brushes.SwatchBlue400;
                }
                return _Primary400;
            }
            set
            {
                _Primary400 = value;
            }
        }

        static Brush _Primary300;
        public static Brush Primary300
        {
            get
            {
                if (_Primary300 == null)
                {
                    _Primary300 = Brushes.SwatchBlue300;
                }
                return _Primary300;
            }
            set
            {
                _Primary300 = value;
            }
        }

        static Brush _Primary200;
        public static Brush Primary200
        {
            get
            {
                if (_Primary200 == null)
                {
                    _Primary200 = Brushes.SwatchBlue200;
                }
                return _Primary200;
            }
            set
            {
                _Primary200 = value;
            }
        }

        static Brush _Primary100;
        public static Brush Primary100
        {
            get
            {
                if (_Primary100 == null)
                {
                    _Primary100 = Brushes.SwatchBlue100;
                }
                return _Primary100;
            }
            set
            {
                _Primary100 = value;
            }
        }

        /// <summary>
        /// Primary000 closes the blue ramp; the numbering runs from 900 down to 000 in steps of
        /// 100, giving ten Primary entries.
        /// </summary>
        static Brush _Primary000;
        public static Brush Primary000
        {
            get
            {
                if (_Primary000 == null)
                {
                    _Primary000 = Brushes.SwatchBlue000;
                }
                return _Primary000;
            }
            set
            {
                _Primary000 = value;
            }
        }

        /// <summary>
        /// The Neutral ramp starts here and mirrors the Primary one step for step, but its defaults
        /// come from the SwatchGrey brushes instead of SwatchBlue.
        /// </summary>
        static Brush _Neutral900;
        public static Brush Neutral900
        {
            get
            {
                if (_Neutral900 == null)
                {
                    // Reading Neutral900 with nothing assigned stores SwatchGrey900 and returns
                    // it; a second read returns the stored field without consulting the swatch
                    // again.
                    _Neutral900 = Brushes.SwatchGrey900;
                }
                return _Neutral900;
            }
            set
            {
                _Neutral900 = value;
            }
        }

        static Brush _Neutral800;
        public static Brush Neutral800
        {
            get
            {
                if (_Neutral800 == null)
                {
                    _Neutral800 = Brushes.SwatchGrey800;
                }
                return _Neutral800;
            }
            set
            {
                _Neutral800 = value;
            }
        }

        static Brush _Neutral700;
        public static Brush Neutral700
        {
            get
            {
                if (_Neutral700 == null)
                {
                    _Neutral700 = Brushes.SwatchGrey700;
                }
                return _Neutral700;
            }
            set
            {
                _Neutral700 = value;
            }
        }

        static Brush _Neutral600;
        public static Brush Neutral600
        {
            get
            {
                if (_Neutral600 == null)
                {
                    _Neutral600 = Brushes.SwatchGrey600;
                }
                return _Neutral600;
            }
            set
            {
                _Neutral600 = value;
            }
        }

        /// <summary>
        /// Neutral500 has its own backing field, separate from Primary500, so overriding one leaves
        /// the other and all remaining steps on their own values.
        /// </summary>
        static Brush _Neutral500;
        public static Brush Neutral500
        {
            get
            {
                if (_Neutral500 == null)
                {
                    _Neutral500 = Brushes.SwatchGrey500;
                }
                return _Neutral500;
            }
            set
            {
                _Neutral500 = value;
            }
        }

        static Brush _Neutral400;
        public static Brush Neutral400
        {
            get
            {
                if (_Neutral400 == null)
                {
                    _Neutral400 = Brushes.SwatchGrey400;
                }
                return _Neutral400;
            }
            set
            {
                _Neutral400 = value;
            }
        }

        static Brush _Neutral300;
        public static Brush Neutral300
        {
            get
            {
                if (_Neutral300 == null)
                {
                    _Neutral300 = Brushes.SwatchGrey300;
                }
                return _Neutral300;
            }
            set
            {
                _Neutral300 = value;
            }
        }

        static Brush _Neutral200;
        public static Brush Neutral200
        {
            get
            {
                if (_Neutral200 == null)
                {
                    _Neutral200 = Brushes.SwatchGrey200;
                }
                return _Neutral200;
            }
            set
            {
                _Neutral200 = value;
            }
        }

        static Brush _Neutral100;
        public static Brush Neutral100
        {
            get
            {
                if (_Neutral100 == null)
                {
                    _Neutral100 = Brushes.SwatchGrey100;
                }
                return _Neutral100;
            }
            set
            {
                _Neutral100 = value;
            }
        }

        static Brush _Neutral000;
        public static Brush Neutral000
        {
            get
            {
                if (_Neutral000 == null)
                {
                    _Neutral000 = Brushes.SwatchGrey000;
                }
                return _Neutral000;
            }
            // As with the other setters, assigning null reverts Neutral000 to SwatchGrey000 on the
            // next read rather than leaving it empty.
            set
            {
                _Neutral000 = value;
            }
        }
    }
}
