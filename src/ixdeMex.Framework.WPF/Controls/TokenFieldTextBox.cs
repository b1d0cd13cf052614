/*
 * A text box that adds watermark text, a watermark brush and a type-ahead string as bindable
 * properties, with no behaviour of its own. Any display of these values comes from the default
 * style keyed on this type, which the static constructor selects. Because none of the properties
 * has a change callback, setting them only affects templates or bindings that read them.
 */
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Controls
{

    /// <summary>
    /// TextBox wrapper that supports a watermark
    /// </summary>

    public class TokenFieldTextBox
        : TextBox
    {

        #region Dependency properties

        /// <summary>
        /// The metadata carries a null change callback, so the property only stores a value for the
        /// template to bind; it has no default text.
        /// </summary>
        public static readonly DependencyProperty WatermarkProperty = DependencyProperty.Register("Watermark",
            typeof(string),
            typeof(TokenFieldTextBox),
            new FrameworkPropertyMetadata(default(PropertyChangedCallback)));

        /// <summary>
        /// Brush for the watermark text. It has no default, so a style or caller must supply one
        /// for it to differ from a null brush.
        /// </summary>
        public static readonly DependencyProperty WatermarkForegroundProperty = DependencyProperty.Register("WatermarkForeground",
            typeof(Brush),
            typeof(TokenFieldTextBox),
            new FrameworkPropertyMetadata(default(PropertyChangedCallback)));

        /// <summary>
        /// Stored in the same way as the watermark; nothing in this class reads or updates it.
        /// </summary>
        public static readonly DependencyProperty TypeAheadProperty = DependencyProperty.Register("TypeAhead",
            typeof(string),
            typeof(TokenFieldTextBox),
            new FrameworkPropertyMetadata(default(PropertyChangedCallback)));


        #endregion

        #region I-structors

        public TokenFieldTextBox()
            : base()
        {
        }

        static TokenFieldTextBox()
        {
            // Makes the theme look up a style keyed on TokenFieldTextBox rather than TextBox's
            // own.
            DefaultStyleKeyProperty.OverrideMetadata(typeof(TokenFieldTextBox), new FrameworkPropertyMetadata(typeof(TokenFieldTextBox)));
        }

        #endregion

        #region Public properties

        public string Watermark
        {
            get
            {
                return Conversions.ToString(GetValue(WatermarkProperty));
            }
            set
            {
                SetValue(WatermarkProperty, value);
            }
        }

        public Brush WatermarkForeground
        {
            get
            {
                return (Brush)GetValue(WatermarkForegroundProperty);
            }
            set
            {
                SetValue(WatermarkForegroundProperty, value);
            }
        }

        public string TypeAhead
        {
            get
            {
                return Conversions.ToString(GetValue(TypeAheadProperty));
            }
            set
            {
                SetValue(TypeAheadProperty, value);
            }
        }
        #endregion

    }
}
