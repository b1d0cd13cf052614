/*
 * Supplies shared WPF brushes through static properties that build their default on first read and
 * keep it in a static field, so later reads return the same instance. Solid colors go through
 * CreateBrush, which turns a color string into a Brush with _Converter and freezes it.
 * CheckerBrush instead builds a small XAML DrawingBrush as a LINQ to XML tree and parses it with
 * XamlHelper. Most properties also have setters that replace the cached brush for all later
 * readers; setting one back to null makes the next read rebuild its default. All exposes the _Map
 * dictionary, which maps string keys to functions that produce brushes. No call order is needed,
 * because each property creates its own default when first read.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Windows;
using System.Windows.Media;
using System.Xml.Linq;

using ixdeMex.Framework.WPF.Controls.Helpers;

namespace ixdeMex.Framework.WPF.Styles
{
    /// <summary>
    /// Contains all the resources that can used as brushes throughout the LookUp
    /// </summary>
    public sealed partial class Brushes
    {
        #region Construction

        /// <summary>
        /// Private constructor 
        /// </summary>
        private Brushes()
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Returns a collection of all the properties mapped to their keys
        /// </summary>
        public static Dictionary<string, Func<Brush>> All => _Map;

        /// <summary>
        /// Gets a checkers brush
        /// </summary>
        public static Brush CheckerBrush
        {
            // Builds the checker brush once and keeps it in _CheckerBrush. There is no setter, so
            // this first build is the only place the field is assigned.
            get
            {
                // A null field means nothing has been built yet. Later reads skip the whole XML
                // build and return the same frozen instance.
                if (_CheckerBrush == null)
                {
                    // The element tree mirrors XAML markup for a DrawingBrush. Names passed to
                    // XName.Get with an empty namespace argument carry no XML namespace.
                    var db = new XElement(XName.Get("DrawingBrush", ""));
                    // Viewport 0,0,10,10 with Absolute units makes one tile 10 by 10
                    // device-independent pixels, rather than a fraction of the painted area.
                    db.Add(new XAttribute(XName.Get("Viewport", ""), "0,0,10,10"));
                    db.Add(new XAttribute(XName.Get("ViewportUnits", ""), "Absolute"));
                    // Tile repeats the 10 by 10 tile across the whole painted area, which is what
                    // turns one tile into a continuous checker pattern.
                    db.Add(new XAttribute(XName.Get("TileMode", ""), "Tile"));

                    // A dotted element name is XAML property-element syntax, so this element sets
                    // the Drawing property of the DrawingBrush rather than adding a child object.
                    var d = new XElement(XName.Get("DrawingBrush.Drawing", ""));

                    // The group holds two drawings, and they render in the order they are added.
                    // The white background must go in before the gray squares, or the white would
                    // cover them.
                    var dg = new XElement(XName.Get("DrawingGroup", ""));

                    // First drawing: a white square that fills the whole drawing area, giving the
                    // light cells of the checker.
                    var gd = new XElement(XName.Get("GeometryDrawing", ""));
                    gd.Add(new XAttribute(XName.Get("Brush", ""), "White"));
                    var gdg = new XElement(XName.Get("GeometryDrawing.Geometry", ""));
                    var rg = new XElement(XName.Get("RectangleGeometry", ""));
                    // Rect is written as x,y width,height, so this covers 0 to 100 on both axes.
                    // The drawing's 100 by 100 units are scaled down into the 10 pixel viewport,
                    // one pixel for every 10 units.
                    rg.Add(new XAttribute(XName.Get("Rect", ""), "0,0 100,100"));
                    gdg.Add(rg);
                    gd.Add(gdg);
                    dg.Add(gd);

                    // Second drawing: two light gray squares held in one GeometryGroup, so a
                    // single Brush attribute paints both of them.
                    var gd1 = new XElement(XName.Get("GeometryDrawing", ""));
                    gd1.Add(new XAttribute(XName.Get("Brush", ""), "LightGray"));
                    var gdg1 = new XElement(XName.Get("GeometryDrawing.Geometry", ""));
                    var gg1 = new XElement(XName.Get("GeometryGroup", ""));
                    var rg1 = new XElement(XName.Get("RectangleGeometry", ""));
                    // Top-left quarter, x 0 to 50 and y 0 to 50. After scaling 100 units to 10
                    // pixels, it is a 5 by 5 pixel gray cell.
                    rg1.Add(new XAttribute(XName.Get("Rect", ""), "0,0 50,50"));
                    gg1.Add(rg1);
                    var rg2 = new XElement(XName.Get("RectangleGeometry", ""));
                    // Bottom-right quarter, x 50 to 100 and y 50 to 100. Together with the
                    // top-left square, this leaves the other two quarters white, so each tile is a
                    // 2 by 2 checker. Neighbouring tiles then continue the alternation across the
                    // tile edges.
                    rg2.Add(new XAttribute(XName.Get("Rect", ""), "50,50 50,50"));
                    gg1.Add(rg2);
                    gdg1.Add(gg1);
                    gd1.Add(gdg1);
                    dg.Add(gd1);

                    // The tree is nested from the inside out. The group goes into the Drawing
                    // property element, and that element goes into the brush root, so the tree is
                    // complete before it is parsed.
                    d.Add(dg);
                    db.Add(d);

                    // xaml parse re one xml element
                    var b = XamlHelper.Parse<DrawingBrush>(db);
                    // Freezing makes the parsed brush read-only. The single cached instance can
                    // then be shared by every element that uses it, and read from other threads,
                    // without change tracking.
                    b.Freeze();
                    // The field is assigned only after Freeze, so it never holds an unfrozen
                    // checker brush.
                    _CheckerBrush = b;
                }

                // Every read after the first returns this same instance.
                return _CheckerBrush;
            }
        }

        /// <summary>
        /// Creates the brush.
        /// </summary>
        /// <param name="color">The color.</param>
        /// <returns></returns>
        private static Brush CreateBrush(string color)
        {
            // _Converter turns the color text into an object that is cast to Brush. In the WPF
            // color syntax these strings use, six hex digits are RGB, such as #db0000, and eight
            // digits put alpha first, such as #22007acc.
            var brush = (Brush)_Converter.ConvertFrom(color);
            // Each default is frozen before it is returned, so a default brush can be shared
            // across elements and threads. Brushes passed to the setters are stored as given and
            // are not frozen by this class.
            brush.Freeze();
            return brush;
        }

        /// <summary>
        /// Gets the error brush.
        /// </summary>
        /// <value>The error brush.</value>
        public static Brush ErrorBrush
        {
            // Every color property below follows the same pattern: a null field means build the
            // default, and otherwise the cached instance is returned until a setter replaces it.
            get
            {
                if (_ErrorBrush == null)
                {
                    // #db0000 is opaque red: the red channel is 0xdb (219 of 255), and green and
                    // blue are 0.
                    _ErrorBrush = CreateBrush("#db0000");
                }
                // Later reads return this same frozen instance, so all controls that read it share
                // one object.
                return _ErrorBrush;
            }
            // Stores the value without freezing or checking it. Assigning null makes the next get
            // rebuild the #db0000 default.
            set { 
                _ErrorBrush = value; 
            }
        }
        
        /// <summary>
        /// Gets or sets the default error background.
        /// </summary>
        /// <value>The default error background.</value>
        public static Brush DefaultErrorBackground
        {
            get
            {
                if (_DefaultErrorBackground == null)
                {
                    // #c43c35 is a separate red from ErrorBrush. Each property keeps its own
                    // field, so replacing one leaves the other unchanged.
                    _DefaultErrorBackground = CreateBrush("#c43c35");
                }
                return _DefaultErrorBackground;
            }
            // Only this property's field changes. ErrorBrush and ValidationBorderBrush keep their
            // own brushes.
            set { _DefaultErrorBackground = value; }
        }

        /// <summary>
        /// Gets or sets the blue accent default brush
        /// </summary>
        public static Brush AccentBrush
        {
            get
            {
                if (_AccentBrush == null)
                {
                    // #007acc is the base accent. AccentBrushOver, AccentBrushPressed and
                    // AccentBrushDark keep their own defaults and do not follow this one if it is
                    // replaced.
                    _AccentBrush = CreateBrush("#007acc");
                }
                return _AccentBrush;
            }
            // Replacing the accent here does not recolor the over, pressed or translucent accent
            // properties, which each cache their own brush.
            set { _AccentBrush = value; }
        }

        /// <summary>
        /// Gets or sets the brush for the mouse over state of blue accented controls
        /// </summary>
        public static Brush AccentBrushOver
        {
            get
            {
                if (_AccentBrushOver == null)
                {
                    // #0089e6 is a lighter shade than AccentBrush's #007acc: green is 0x89 against
                    // 0x7a, and blue is 0xe6 against 0xcc.
                    _AccentBrushOver = CreateBrush("#0089e6");
                }
                return _AccentBrushOver;
            }
            set { _AccentBrushOver = value; }
        }

        /// <summary>
        /// Gets or sets the brush for the pressed state of blue accented controls
        /// </summary>
        public static Brush AccentBrushPressed
        {
            get
            {
                if (_AccentBrushPressed == null)
                {
                    // #006bb3 is darker than AccentBrush on both green (0x6b against 0x7a) and
                    // blue (0xb3 against 0xcc). This gives a rest, over and pressed sequence of
                    // medium, lighter and darker.
                    _AccentBrushPressed = CreateBrush("#006bb3");
                }
                return _AccentBrushPressed;
            }
            set { _AccentBrushPressed = value; }
        }

        /// <summary>
        /// Gets or sets the dark default accent brush
        /// </summary>
        public static Brush AccentBrushDark
        {
            get
            {
                if (_AccentBrushDark == null)
                {
                    // Hex digits are not case-sensitive in this syntax, so the mixed upper and
                    // lower case across these defaults has no effect on the color.
                    _AccentBrushDark = CreateBrush("#004F9B");
                }
                return _AccentBrushDark;
            }
            set { _AccentBrushDark = value; }
        }

        /// <summary>
        /// Gets or sets the brush used as the background of selected items in
        /// controls like ListBox, DataGrid, etc.
        /// </summary>
        public static Brush SelectionBrush
        {
            get
            {
                if (_SelectionBrush == null)
                {
                    // #deecf9 is an opaque pale blue. Text drawn on it needs no blending with
                    // whatever lies beneath.
                    _SelectionBrush = CreateBrush("#deecf9");
                }
                return _SelectionBrush;
            }
            set { _SelectionBrush = value; }
        }

        /// <summary>
        /// Gets or sets the accent over brush.
        /// </summary>
        /// <value>The accent over brush.</value>
        public static Brush AccentOverBrush
        {
            get
            {
                if (_AccentOverBrush == null)
                {
                    // The first pair of digits is alpha: 0x22 is 34 of 255, about 13 percent
                    // opacity over the accent RGB 007acc. VSHoverBlue has the same default string
                    // but its own field.
                    _AccentOverBrush = CreateBrush("#22007acc");
                }
                return _AccentOverBrush;
            }
            set { _AccentOverBrush = value; }
        }

        /// <summary>
        /// This brush is a partial opacity version of the AccentBrush. Handy
        /// when you need to highlight something when you may be atop something
        /// else of a similar color. We don't actually put this in XAML but BasedOn
        /// off it because it doesn't work that way.
        /// </summary>
        public static Brush AccentBrushP10
        {
            get
            {
                if (_AccentBrushP10 == null)
                {
                    // Six digits make this brush fully opaque. Its lighter tone comes from the RGB
                    // values themselves, not from an alpha channel, so it hides whatever is
                    // beneath it.
                    _AccentBrushP10 = CreateBrush("#77c8ff");
                }
                return _AccentBrushP10;
            }
            set { _AccentBrushP10 = value; }
        }

        /// <summary>
        /// This brush is a partial opacity version of the AccentBrush. Handy
        /// when you need to highlight something when you may be atop something
        /// else of a similar color. We don't actually put this in XAML but BasedOn
        /// off it because it doesn't work that way.
        /// </summary>
        public static Brush AccentBrushP15
        {
            get
            {
                if (_AccentBrushP15 == null)
                {
                    // #cceaff is also opaque, and it is lighter than AccentBrushP10's #77c8ff on
                    // every channel.
                    _AccentBrushP15 = CreateBrush("#cceaff");
                }
                return _AccentBrushP15;
            }
            set { _AccentBrushP15 = value; }
        }

        /// <summary>
        /// Gets or sets the black brush
        /// </summary>
        public static Brush BlackBrush
        {
            get
            {
                if (_BlackBrush == null)
                {
                    // Black, #000000. ControlForegroundBrush has the same default but a separate
                    // field, so setting one does not change the other.
                    _BlackBrush = CreateBrush("#000000");
                }
                return _BlackBrush;
            }
            set { _BlackBrush = value; }
        }

        /// <summary>
        /// Gets or sets the white brush
        /// </summary>
        public static Brush WhiteBrush
        {
            get
            {
                if (_WhiteBrush == null)
                {
                    // #ffffff. ControlBackgroundBrush starts with the same value but is cached
                    // separately, so the two can diverge after a set.
                    _WhiteBrush = CreateBrush("#ffffff");
                }
                return _WhiteBrush;
            }
            set { _WhiteBrush = value; }
        }

        /// <summary>
        /// Gets or sets the off white brush
        /// </summary>
        public static Brush OffWhiteBrush
        {
            get
            {
                if (_OffWhiteBrush == null)
                {
                    // #f7f7f7 is slightly darker than pure white: each channel is 247 of 255.
                    _OffWhiteBrush = CreateBrush("#f7f7f7");
                }
                return _OffWhiteBrush;
            }
            set { _OffWhiteBrush = value; }
        }

        /// <summary>
        /// Gets or sets the light grey brush
        /// </summary>
        public static Brush LightGreyBrush
        {
            get
            {
                if (_LightGreyBrush == null)
                {
                    // #cccccc is 204 per channel. ControlBorderBrush defaults to the same value in
                    // its own field.
                    _LightGreyBrush = CreateBrush("#cccccc");
                }
                return _LightGreyBrush;
            }
            set { _LightGreyBrush = value; }
        }

        /// <summary>
        /// Gets or sets the an even lighter grey brush
        /// </summary>
        public static Brush LighterGreyBrush
        {
            get
            {
                if (_LighterGreyBrush == null)
                {
                    // #e3e3e3 is 227 per channel, which places it between LightGreyBrush (#cccccc)
                    // and OffWhiteBrush (#f7f7f7).
                    _LighterGreyBrush = CreateBrush("#e3e3e3");
                }
                return _LighterGreyBrush;
            }
            set { _LighterGreyBrush = value; }
        }

        /// <summary>
        /// Gets or sets the mid grey brush
        /// </summary>
        public static Brush MidGreyBrush
        {
            get
            {
                if (_MidGreyBrush == null)
                {
                    // #999999 is 153 per channel.
                    _MidGreyBrush = CreateBrush("#999999");
                }
                return _MidGreyBrush;
            }
            set { _MidGreyBrush = value; }
        }

        /// <summary>
        /// Gets or sets the dark grey brush
        /// </summary>
        public static Brush DarkGreyBrush
        {
            get
            {
                if (_DarkGreyBrush == null)
                {
                    // #666666 is 102 per channel. ControlFocusBorderBrush uses the same default in
                    // a separate field.
                    _DarkGreyBrush = CreateBrush("#666666");
                }
                return _DarkGreyBrush;
            }
            set { _DarkGreyBrush = value; }
        }

        /// <summary>
        /// Gets or sets the mid black brush
        /// </summary>
        public static Brush MidBlackBrush
        {
            get
            {
                if (_MidBlackBrush == null)
                {
                    // #4c4c4c is 76 per channel, darker than DarkGreyBrush's 102.
                    _MidBlackBrush = CreateBrush("#4c4c4c");
                }
                return _MidBlackBrush;
            }
            set { _MidBlackBrush = value; }
        }

        /// <summary>
        /// Gets or sets an off black brush
        /// </summary>
        public static Brush OffBlackBrush
        {
            get
            {
                if (_OffBlackBrush == null)
                {
                    // #333333 is 51 per channel. It is the darkest gray before BlackBrush's 0.
                    _OffBlackBrush = CreateBrush("#333333");
                }
                return _OffBlackBrush;
            }
            set { _OffBlackBrush = value; }
        }

        /// <summary>
        /// Gets or sets the background brush
        /// </summary>
        public static Brush BackgroundBrush
        {
            get
            {
                if (_BackgroundBrush == null)
                {
                    // #f2f2f2 matches ControlDisabledBackgroundBrush's default, again held in a
                    // separate field.
                    _BackgroundBrush = CreateBrush("#f2f2f2");
                }
                return _BackgroundBrush;
            }
            set { _BackgroundBrush = value; }
        }

        /// <summary>
        /// Gets or sets a light grey horizontal or vertical separator
        /// </summary>
        public static Brush LightSep
        {
            get
            {
                if (_LightSep == null)
                {
                    // #dcdfe2 has blue 0xe2 above red 0xdc, which gives a slightly cool light
                    // gray.
                    _LightSep = CreateBrush("#dcdfe2");
                }
                return _LightSep;
            }
            set { _LightSep = value; }
        }

        /// <summary>
        /// Gets or sets the hyperlink brush
        /// </summary>
        public static Brush LinkBrush
        {
            get
            {
                if (_LinkBrush == null)
                {
                    // #21759B is opaque. LinkOverBrush has its own darker default, #005580.
                    _LinkBrush = CreateBrush("#21759B");
                }
                return _LinkBrush;
            }
            set { _LinkBrush = value; }
        }

        /// <summary>
        /// Gets or sets the hyperlink-over brush
        /// </summary>
        public static Brush LinkOverBrush
        {
            get
            {
                if (_LinkOverBrush == null)
                {
                    // #005580 has no red and lower green and blue than LinkBrush's #21759B, so
                    // hovering darkens the link.
                    _LinkOverBrush = CreateBrush("#005580");
                }
                return _LinkOverBrush;
            }
            set { _LinkOverBrush = value; }
        }

        /// <summary>
        /// Gets or sets a light mouse-over brush used for mouse over effect
        /// on transparent background.
        /// </summary>
        public static Brush DarkMouseOverBackground
        {
            get
            {
                if (_DarkMouseOverBackground == null)
                {
                    // Alpha 0x22 is about 13 percent white. It lightens whatever is beneath rather
                    // than hiding it, so it shows on dark backgrounds.
                    _DarkMouseOverBackground = CreateBrush("#22ffffff");
                }
                return _DarkMouseOverBackground;
            }
            set { _DarkMouseOverBackground = value; }
        }

        /// <summary>
        /// Gets or sets the frosted background used for things like toolbars.
        /// Helpful for showing part of the DrawingSurface so the user has context
        /// of what they are doing.
        /// </summary>
        public static Brush FrostedBackground
        {
            get
            {
                if (_FrostedBackground == null)
                {
                    // Alpha 0xcc is 204 of 255, which is 80 percent white. About a fifth of the
                    // content behind still shows through.
                    _FrostedBackground = CreateBrush("#ccffffff");
                }
                return _FrostedBackground;
            }
            set { _FrostedBackground = value; }
        }

        /// <summary>
        /// Gets or sets shadow brush used for drop shadows and such.
        /// </summary>
        public static Brush ShadowBrush
        {
            get
            {
                if (_ShadowBrush == null)
                {
                    // Alpha 0xAA is 170 of 255, about 67 percent black. Whatever is behind still
                    // shows through faintly.
                    _ShadowBrush = CreateBrush("#AA000000");
                }
                return _ShadowBrush;
            }
            set { _ShadowBrush = value; }
        }

        /// <summary>
        /// The following brushes are recommended to be used as you create
        /// controls to ensure their colors are easily changed.
        /// </summary>
        public static Brush ControlBackgroundBrush
        {
            get
            {
                if (_ControlBackgroundBrush == null)
                {
                    // Same #ffffff default as WhiteBrush, but a separate field. Overriding this
                    // one restyles control backgrounds without touching WhiteBrush.
                    _ControlBackgroundBrush = CreateBrush("#ffffff");
                }
                return _ControlBackgroundBrush;
            }
            set { _ControlBackgroundBrush = value; }
        }

        /// <summary>
        /// Gets or sets the control foreground brush
        /// </summary>
        public static Brush ControlForegroundBrush
        {
            get
            {
                if (_ControlForegroundBrush == null)
                {
                    // Same #000000 default as BlackBrush, cached separately.
                    _ControlForegroundBrush = CreateBrush("#000000");
                }
                return _ControlForegroundBrush;
            }
            set { _ControlForegroundBrush = value; }
        }

        /// <summary>
        /// Gets or sets the control border brush
        /// </summary>
        public static Brush ControlBorderBrush
        {
            get
            {
                if (_ControlBorderBrush == null)
                {
                    // #cccccc is the resting border. ControlOverBorderBrush and
                    // ControlFocusBorderBrush have darker defaults.
                    _ControlBorderBrush = CreateBrush("#cccccc");
                }
                return _ControlBorderBrush;
            }
            set { _ControlBorderBrush = value; }
        }

        /// <summary>
        /// Gets or sets the control over border brush.
        /// </summary>
        /// <value>The control over border brush.</value>
        public static Brush ControlOverBorderBrush
        {
            get
            {
                if (_ControlOverBorderBrush == null)
                {
                    // #aaaaaa (170 per channel) sits between the resting border #cccccc (204) and
                    // the focus border #666666 (102). Hover is therefore darker than rest, and
                    // focus darker still.
                    _ControlOverBorderBrush = CreateBrush("#aaaaaa");
                }
                return _ControlOverBorderBrush;
            }
            set { _ControlOverBorderBrush = value; }
        }

        /// <summary>
        /// Gets or sets the control focus border brush.
        /// </summary>
        /// <value>The control focus border brush.</value>
        public static Brush ControlFocusBorderBrush
        {
            get
            {
                if (_ControlFocusBorderBrush == null)
                {
                    // #666666 is the darkest of the three border defaults.
                    _ControlFocusBorderBrush = CreateBrush("#666666");
                }
                return _ControlFocusBorderBrush;
            }
            set { _ControlFocusBorderBrush = value; }
        }

        /// <summary>
        /// Gets or sets the control disabled foreground brush
        /// </summary>
        public static Brush ControlDisabledForegroundBrush
        {
            get
            {
                if (_ControlDisabledForegroundBrush == null)
                {
                    // #888888 is 136 per channel. It is lighter than the black default foreground,
                    // which is 0.
                    _ControlDisabledForegroundBrush = CreateBrush("#888888");
                }
                return _ControlDisabledForegroundBrush;
            }
            set { _ControlDisabledForegroundBrush = value; }
        }

        /// <summary>
        /// Gets or sets the control disabled border brush
        /// </summary>
        public static Brush ControlDisabledBorderBrush
        {
            get
            {
                if (_ControlDisabledBorderBrush == null)
                {
                    // #dddddd is 221 per channel, lighter than the enabled border's 204.
                    _ControlDisabledBorderBrush = CreateBrush("#dddddd");
                }
                return _ControlDisabledBorderBrush;
            }
            set { _ControlDisabledBorderBrush = value; }
        }

        /// <summary>
        /// Gets or sets the control disabled background brush
        /// </summary>
        public static Brush ControlDisabledBackgroundBrush
        {
            get
            {
                if (_ControlDisabledBackgroundBrush == null)
                {
                    // #f2f2f2 is 242 per channel, slightly darker than the white default control
                    // background.
                    _ControlDisabledBackgroundBrush = CreateBrush("#f2f2f2");
                }
                return _ControlDisabledBackgroundBrush;
            }
            set { _ControlDisabledBackgroundBrush = value; }
        }

        /// <summary>
        /// Gets or sets the control readonly background brush
        /// </summary>
        public static Brush ControlReadOnlyBackgroundBrush
        {
            get
            {
                if (_ControlReadOnlyBackgroundBrush == null)
                {
                    // #f9f9f9 is 249 per channel. It lies between the white control background and
                    // the disabled background #f2f2f2.
                    _ControlReadOnlyBackgroundBrush = CreateBrush("#f9f9f9");
                }
                return _ControlReadOnlyBackgroundBrush;
            }
            set { _ControlReadOnlyBackgroundBrush = value; }
        }

        /// <summary>
        /// The validation border brush.
        /// </summary>
        public static Brush ValidationBorderBrush
        {
            get
            {
                if (_ValidationBorderBrush == null)
                {
                    // #B94A48 differs from both ErrorBrush (#db0000) and DefaultErrorBackground
                    // (#c43c35), and each of these reds is cached in its own field.
                    _ValidationBorderBrush = CreateBrush("#B94A48");
                }
                return _ValidationBorderBrush;
            }
            set { _ValidationBorderBrush = value; }
        }

        /// <summary>
        /// Success and warning colors
        /// </summary>
        public static Brush WarningForeground
        {
            get
            {
                if (_WarningForeground == null)
                {
                    // #955904 is an opaque dark amber.
                    _WarningForeground = CreateBrush("#955904");
                }
                return _WarningForeground;
            }
            set { _WarningForeground = value; }
        }

        /// <summary>
        /// Gets the OK foreground.
        /// </summary>
        /// <value>The OK foreground.</value>
        public static Brush OKForeground
        {
            get
            {
                if (_OKForeground == null)
                {
                    // #0e5b0d is an opaque dark green, green channel 0x5b.
                    _OKForeground = CreateBrush("#0e5b0d");
                }
                return _OKForeground;
            }
            set { _OKForeground = value; }
        }

        /// <summary>
        /// Use this for color overlays, like when a dialog is showing.
        /// </summary>
        public static Brush SemiTransparentOverlay
        {
            get
            {
                if (_SemiTransparentOverlay == null)
                {
                    // Alpha 0x99 is 153 of 255, which is 60 percent black.
                    _SemiTransparentOverlay = CreateBrush("#99000000");
                }
                return _SemiTransparentOverlay;
            }
            set { _SemiTransparentOverlay = value; }
        }

        /// <summary>
        /// Metro colors - Trying out for now because I love them.
        /// Source: http://design.tutsplus.com/articles/the-meaning-of-colors-color-combinations-for-flat-design--cms-19514
        /// </summary>
        public static Brush MetroLightTeal
        {

            get
            {
                if (_MetroLightTeal == null)
                {
                    // #1ABC9C pairs with MetroDarkTeal's #16A085, which is lower on every channel.
                    _MetroLightTeal = CreateBrush("#1ABC9C");
                }
                return _MetroLightTeal;
            }
            set { _MetroLightTeal = value; }
        }

        /// <summary>
        /// Gets the metro dark teal.
        /// </summary>
        /// <value>The metro dark teal.</value>
        public static Brush MetroDarkTeal
        {

            get
            {
                if (_MetroDarkTeal == null)
                {
                    // #16A085 is the darker member of the teal pair.
                    _MetroDarkTeal = CreateBrush("#16A085");
                }
                return _MetroDarkTeal;
            }
            set { _MetroDarkTeal = value; }
        }

        /// <summary>
        /// Gets the metro light green.
        /// </summary>
        /// <value>The metro light green.</value>
        public static Brush MetroLightGreen
        {

            get
            {
                if (_MetroLightGreen == null)
                {
                    // #2ECC71 pairs with MetroDarkGreen's #27AE60, which is lower on every
                    // channel.
                    _MetroLightGreen = CreateBrush("#2ECC71");
                }
                return _MetroLightGreen;
            }
            set { _MetroLightGreen = value; }
        }

        /// <summary>
        /// Gets the metro dark green.
        /// </summary>
        /// <value>The metro dark green.</value>
        public static Brush MetroDarkGreen
        {

            get
            {
                if (_MetroDarkGreen == null)
                {
                    // #27AE60 is the darker member of the green pair.
                    _MetroDarkGreen = CreateBrush("#27AE60");
                }
                return _MetroDarkGreen;
            }
            set { _MetroDarkGreen = value; }
        }

        /// <summary>
        /// Gets the metro light blue.
        /// </summary>
        /// <value>The metro light blue.</value>
        public static Brush MetroLightBlue
        {

            get
            {
                if (_MetroLightBlue == null)
                {
                    // #3498DB pairs with MetroDarkBlue's #2980B9, which is lower on every channel.
                    _MetroLightBlue = CreateBrush("#3498DB");
                }
                return _MetroLightBlue;
            }
            set { _MetroLightBlue = value; }
        }

        /// <summary>
        /// Gets the metro dark blue.
        /// </summary>
        /// <value>The metro dark blue.</value>
        public static Brush MetroDarkBlue
        {

            get
            {
                if (_MetroDarkBlue == null)
                {
                    // #2980B9 is the darker member of the blue pair.
                    _MetroDarkBlue = CreateBrush("#2980B9");
                }
                return _MetroDarkBlue;
            }
            set { _MetroDarkBlue = value; }
        }

        /// <summary>
        /// Gets the metro light purple.
        /// </summary>
        /// <value>The metro light purple.</value>
        public static Brush MetroLightPurple
        {

            get
            {
                if (_MetroLightPurple == null)
                {
                    // #9B59B6 pairs with MetroDarkPurple's #8E44AD, which is lower on every
                    // channel.
                    _MetroLightPurple = CreateBrush("#9B59B6");
                }
                return _MetroLightPurple;
            }
            set { _MetroLightPurple = value; }
        }

        /// <summary>
        /// Gets the metro dark purple.
        /// </summary>
        /// <value>The metro dark purple.</value>
        public static Brush MetroDarkPurple
        {

            get
            {
                if (_MetroDarkPurple == null)
                {
                    // #8E44AD is the darker member of the purple pair.
                    _MetroDarkPurple = CreateBrush("#8E44AD");
                }
                return _MetroDarkPurple;
            }
            set { _MetroDarkPurple = value; }
        }

        /// <summary>
        /// Gets the metro light blue grey.
        /// </summary>
        /// <value>The metro light blue grey.</value>
        public static Brush MetroLightBlueGrey
        {

            get
            {
                if (_MetroLightBlueGrey == null)
                {
                    // #34495E pairs with MetroDarkBlueGrey's #2C3E50, which is lower on every
                    // channel.
                    _MetroLightBlueGrey = CreateBrush("#34495E");
                }
                return _MetroLightBlueGrey;
            }
            set { _MetroLightBlueGrey = value; }
        }

        /// <summary>
        /// Gets the metro dark blue grey.
        /// </summary>
        /// <value>The metro dark blue grey.</value>
        public static Brush MetroDarkBlueGrey
        {

            get
            {
                if (_MetroDarkBlueGrey == null)
                {
                    // #2C3E50 is the darker member of the blue-grey pair.
                    _MetroDarkBlueGrey = CreateBrush("#2C3E50");
                }
                return _MetroDarkBlueGrey;
            }
            set { _MetroDarkBlueGrey = value; }
        }

        /// <summary>
        /// Gets the metro light yellow.
        /// </summary>
        /// <value>The metro light yellow.</value>
        public static Brush MetroLightYellow
        {

            get
            {
                if (_MetroLightYellow == null)
                {
                    // #F1C40F, with green 0xC4. MetroDarkYellow's #F39C12 has lower green but
                    // slightly higher red and blue.
                    _MetroLightYellow = CreateBrush("#F1C40F");
                }
                return _MetroLightYellow;
            }
            set { _MetroLightYellow = value; }
        }

        /// <summary>
        /// Gets the metro dark yellow.
        /// </summary>
        /// <value>The metro dark yellow.</value>
        public static Brush MetroDarkYellow
        {

            get
            {
                if (_MetroDarkYellow == null)
                {
                    // #F39C12: its green of 0x9C, below the light yellow's 0xC4, shifts this shade
                    // toward orange.
                    _MetroDarkYellow = CreateBrush("#F39C12");
                }
                return _MetroDarkYellow;
            }
            set { _MetroDarkYellow = value; }
        }

        /// <summary>
        /// Gets the metro light orange.
        /// </summary>
        /// <value>The metro light orange.</value>
        public static Brush MetroLightOrange
        {

            get
            {
                if (_MetroLightOrange == null)
                {
                    // #E67E22 pairs with MetroDarkOrange's #D35400.
                    _MetroLightOrange = CreateBrush("#E67E22");
                }
                return _MetroLightOrange;
            }
            set { _MetroLightOrange = value; }
        }

        /// <summary>
        /// Gets the metro dark orange.
        /// </summary>
        /// <value>The metro dark orange.</value>
        public static Brush MetroDarkOrange
        {

            get
            {
                if (_MetroDarkOrange == null)
                {
                    // #D35400 has no blue, and its red and green are below the light orange's.
                    _MetroDarkOrange = CreateBrush("#D35400");
                }
                return _MetroDarkOrange;
            }
            set { _MetroDarkOrange = value; }
        }

        /// <summary>
        /// Gets the metro light red.
        /// </summary>
        /// <value>The metro light red.</value>
        public static Brush MetroLightRed
        {

            get
            {
                if (_MetroLightRed == null)
                {
                    // #E74C3C pairs with MetroDarkRed's #C0392B, which is lower on every channel.
                    _MetroLightRed = CreateBrush("#E74C3C");
                }
                return _MetroLightRed;
            }
            set { _MetroLightRed = value; }
        }

        /// <summary>
        /// Gets the metro dark red.
        /// </summary>
        /// <value>The metro dark red.</value>
        public static Brush MetroDarkRed
        {

            get
            {
                if (_MetroDarkRed == null)
                {
                    // #C0392B is the darker member of the red pair.
                    _MetroDarkRed = CreateBrush("#C0392B");
                }
                return _MetroDarkRed;
            }
            set { _MetroDarkRed = value; }
        }

        /// <summary>
        /// Gets the metro light grey.
        /// </summary>
        /// <value>The metro light grey.</value>
        public static Brush MetroLightGrey
        {

            get
            {
                if (_MetroLightGrey == null)
                {
                    // #95A5A6 pairs with MetroDarkGrey's #7F8C8D, which is lower on every channel.
                    _MetroLightGrey = CreateBrush("#95A5A6");
                }
                return _MetroLightGrey;
            }
            set { _MetroLightGrey = value; }
        }

        /// <summary>
        /// Gets the metro dark grey.
        /// </summary>
        /// <value>The metro dark grey.</value>
        public static Brush MetroDarkGrey
        {

            get
            {
                if (_MetroDarkGrey == null)
                {
                    // #7F8C8D is the darker member of the grey pair.
                    _MetroDarkGrey = CreateBrush("#7F8C8D");
                }
                return _MetroDarkGrey;
            }
            set { _MetroDarkGrey = value; }
        }

        /// <summary>
        /// Translucent accent: alpha 0x33 is 51 of 255, 20 percent opacity over RGB 007acc. It is
        /// stronger than VSHoverBlue's 0x22.
        /// </summary>
        public static Brush VSSelectionBlue
        {
            get
            {
                if (_VSSelectionBlue == null)
                {
                    _VSSelectionBlue = CreateBrush("#33007acc");
                }
                return _VSSelectionBlue;
            }
            // Replacing this brush does not affect AccentBrush, even though the default RGB values
            // match.
            set {
                _VSSelectionBlue = value;
            }
        }

        /// <summary>
        /// Same default string as AccentOverBrush (alpha 0x22, about 13 percent), but a separate
        /// cached field, so the two can be overridden independently.
        /// </summary>
        public static Brush VSHoverBlue
        {
            get
            {
                if (_VSHoverBlue == null)
                {
                    _VSHoverBlue = CreateBrush("#22007acc");
                }
                return _VSHoverBlue;
            }
            set
            {
                _VSHoverBlue = value;
            }
        }

        /// <summary>
        /// #1a88d1 is opaque and slightly lighter than AccentBrush's #007acc on every channel.
        /// </summary>
        public static Brush VSOverBlue
        {
            get
            {
                if (_VSOverBlue == null)
                {
                    _VSOverBlue = CreateBrush("#1a88d1");
                }
                return _VSOverBlue;
            }
            set
            {
                _VSOverBlue = value;
            }
        }

        /// <summary>
        /// #e5f1fa is an opaque, very pale blue, close to SelectionBrush's #deecf9 but a separate
        /// default.
        /// </summary>
        public static Brush VSLightBlue
        {
            get
            {
                if (_VSLightBlue == null)
                {
                    _VSLightBlue = CreateBrush("#e5f1fa");
                }
                return _VSLightBlue;
            }
            set
            {
                _VSLightBlue = value;
            }
        }

        #region Swatches   

        #region Red

        /// <summary>
        /// Swatch scales run from 900, the darkest, down to 000, the lightest: Red900 is #610404
        /// and Red000 is #FFEEEE. Every step is its own lazily built, frozen brush.
        /// </summary>
        public static Brush SwatchRed900
        {
            get
            {
                if (_SwatchRed900 == null)
                {
                    // #610404: red 0x61 (97 of 255), with green and blue both 4.
                    _SwatchRed900 = CreateBrush("#610404");
                }
                return _SwatchRed900;
            }
            // A setter replaces a single step only. The neighbouring swatch steps keep their own
            // brushes.
            set
            {
                _SwatchRed900 = value;
            }
        }

        public static Brush SwatchRed800
        {
            get
            {
                if (_SwatchRed800 == null)
                {
                    _SwatchRed800 = CreateBrush("#780A0A");
                }
                return _SwatchRed800;
            }
            set
            {
                _SwatchRed800 = value;
            }
        }

        public static Brush SwatchRed700
        {
            get
            {
                if (_SwatchRed700 == null)
                {
                    _SwatchRed700 = CreateBrush("#911111");
                }
                return _SwatchRed700;
            }
            set
            {
                _SwatchRed700 = value;
            }
        }

        public static Brush SwatchRed600
        {
            get
            {
                if (_SwatchRed600 == null)
                {
                    _SwatchRed600 = CreateBrush("#A61B1B");
                }
                return _SwatchRed600;
            }
            set
            {
                _SwatchRed600 = value;
            }
        }

        public static Brush SwatchRed500
        {
            get
            {
                if (_SwatchRed500 == null)
                {
                    // #BA2525 is the middle step of the plain red scale.
                    _SwatchRed500 = CreateBrush("#BA2525");
                }
                return _SwatchRed500;
            }
            set
            {
                _SwatchRed500 = value;
            }
        }

        public static Brush SwatchRed400
        {
            get
            {
                if (_SwatchRed400 == null)
                {
                    _SwatchRed400 = CreateBrush("#D64545");
                }
                return _SwatchRed400;
            }
            set
            {
                _SwatchRed400 = value;
            }
        }

        public static Brush SwatchRed300
        {
            get
            {
                if (_SwatchRed300 == null)
                {
                    _SwatchRed300 = CreateBrush("#E66A6A");
                }
                return _SwatchRed300;
            }
            set
            {
                _SwatchRed300 = value;
            }
        }

        public static Brush SwatchRed200
        {
            get
            {
                if (_SwatchRed200 == null)
                {
                    _SwatchRed200 = CreateBrush("#F29B9B");
                }
                return _SwatchRed200;
            }
            set
            {
                _SwatchRed200 = value;
            }
        }

        public static Brush SwatchRed100
        {
            get
            {
                if (_SwatchRed100 == null)
                {
                    // #FACDCD, the second lightest red step.
                    _SwatchRed100 = CreateBrush("#FACDCD");
                }
                return _SwatchRed100;
            }
            set
            {
                _SwatchRed100 = value;
            }
        }

        public static Brush SwatchRed000
        {
            get
            {
                if (_SwatchRed000 == null)
                {
                    // #FFEEEE is the lightest red step, with red at full 255 and green and blue at
                    // 238.
                    _SwatchRed000 = CreateBrush("#FFEEEE");
                }
                return _SwatchRed000;
            }
            set
            {
                _SwatchRed000 = value;
            }
        }


        /// <summary>
        /// The vivid red series uses the same 900 to 000 numbering with separate values, from
        /// #610316 down to #FFE3E3.
        /// </summary>
        public static Brush SwatchRedVivid900
        {
            get
            {
                if (_SwatchRedVivid900 == null)
                {
                    // #610316 has a little blue (0x16), unlike the plain Red900's #610404.
                    _SwatchRedVivid900 = CreateBrush("#610316");
                }
                return _SwatchRedVivid900;
            }
            set
            {
                _SwatchRedVivid900 = value;
            }
        }

        public static Brush SwatchRedVivid800
        {
            get
            {
                if (_SwatchRedVivid800 == null)
                {
                    _SwatchRedVivid800 = CreateBrush("#8A041A");
                }
                return _SwatchRedVivid800;
            }
            set
            {
                _SwatchRedVivid800 = value;
            }
        }

        public static Brush SwatchRedVivid700
        {
            get
            {
                if (_SwatchRedVivid700 == null)
                {
                    _SwatchRedVivid700 = CreateBrush("#AB091E");
                }
                return _SwatchRedVivid700;
            }
            set
            {
                _SwatchRedVivid700 = value;
            }
        }

        public static Brush SwatchRedVivid600
        {
            get
            {
                if (_SwatchRedVivid600 == null)
                {
                    _SwatchRedVivid600 = CreateBrush("#CF1124");
                }
                return _SwatchRedVivid600;
            }
            set
            {
                _SwatchRedVivid600 = value;
            }
        }

        public static Brush SwatchRedVivid500
        {
            get
            {
                if (_SwatchRedVivid500 == null)
                {
                    // #E12D39 is the middle step of the vivid red scale.
                    _SwatchRedVivid500 = CreateBrush("#E12D39");
                }
                return _SwatchRedVivid500;
            }
            set
            {
                _SwatchRedVivid500 = value;
            }
        }

        public static Brush SwatchRedVivid400
        {
            get
            {
                if (_SwatchRedVivid400 == null)
                {
                    _SwatchRedVivid400 = CreateBrush("#EF4E4E");
                }
                return _SwatchRedVivid400;
            }
            set
            {
                _SwatchRedVivid400 = value;
            }
        }

        public static Brush SwatchRedVivid300
        {
            get
            {
                if (_SwatchRedVivid300 == null)
                {
                    _SwatchRedVivid300 = CreateBrush("#F86A6A");
                }
                return _SwatchRedVivid300;
            }
            set
            {
                _SwatchRedVivid300 = value;
            }
        }

        public static Brush SwatchRedVivid200
        {
            get
            {
                if (_SwatchRedVivid200 == null)
                {
                    _SwatchRedVivid200 = CreateBrush("#FF9B9B");
                }
                return _SwatchRedVivid200;
            }
            set
            {
                _SwatchRedVivid200 = value;
            }
        }

        public static Brush SwatchRedVivid100
        {
            get
            {
                if (_SwatchRedVivid100 == null)
                {
                    _SwatchRedVivid100 = CreateBrush("#FFBDBD");
                }
                return _SwatchRedVivid100;
            }
            set
            {
                _SwatchRedVivid100 = value;
            }
        }

        public static Brush SwatchRedVivid000
        {
            get
            {
                if (_SwatchRedVivid000 == null)
                {
                    // #FFE3E3 is the lightest vivid red step.
                    _SwatchRedVivid000 = CreateBrush("#FFE3E3");
                }
                return _SwatchRedVivid000;
            }
            set
            {
                _SwatchRedVivid000 = value;
            }
        }

        #endregion


        #region Orange

        /// <summary>
        /// The orange scale again runs from 900, dark (#572508), to 000, light (#FFEFE6).
        /// </summary>
        public static Brush SwatchOrange900
        {
            get
            {
                if (_SwatchOrange900 == null)
                {
                    // #572508 has red 0x57, green 0x25 and blue 0x08.
                    _SwatchOrange900 = CreateBrush("#572508");
                }
                return _SwatchOrange900;
            }
            set
            {
                _SwatchOrange900 = value;
            }
        }

        public static Brush SwatchOrange800
        {
            get
            {
                if (_SwatchOrange800 == null)
                {
                    _SwatchOrange800 = CreateBrush("#77340D");
                }
                return _SwatchOrange800;
            }
            set
            {
                _SwatchOrange800 = value;
            }
        }

        public static Brush SwatchOrange700
        {
            get
            {
                if (_SwatchOrange700 == null)
                {
                    _SwatchOrange700 = CreateBrush("#8C3D10");
                }
                return _SwatchOrange700;
            }
            set
            {
                _SwatchOrange700 = value;
            }
        }

        public static Brush SwatchOrange600
        {
            get
            {
                if (_SwatchOrange600 == null)
                {
                    _SwatchOrange600 = CreateBrush("#AB4E19");
                }
                return _SwatchOrange600;
            }
            set
            {
                _SwatchOrange600 = value;
            }
        }

        public static Brush SwatchOrange500
        {
            get
            {
                if (_SwatchOrange500 == null)
                {
                    // #C65D21 is the middle step of the orange scale.
                    _SwatchOrange500 = CreateBrush("#C65D21");
                }
                return _SwatchOrange500;
            }
            set
            {
                _SwatchOrange500 = value;
            }
        }

        public static Brush SwatchOrange400
        {
            get
            {
                if (_SwatchOrange400 == null)
                {
                    _SwatchOrange400 = CreateBrush("#E67635");
                }
                return _SwatchOrange400;
            }
            set
            {
                _SwatchOrange400 = value;
            }
        }

        public static Brush SwatchOrange300
        {
            get
            {
                if (_SwatchOrange300 == null)
                {
                    _SwatchOrange300 = CreateBrush("#EF8E58");
                }
                return _SwatchOrange300;
            }
            set
            {
                _SwatchOrange300 = value;
            }
        }

        public static Brush SwatchOrange200
        {
            get
            {
                if (_SwatchOrange200 == null)
                {
                    _SwatchOrange200 = CreateBrush("#FAB38B");
                }
                return _SwatchOrange200;
            }
            set
            {
                _SwatchOrange200 = value;
            }
        }

        public static Brush SwatchOrange100
        {
            get
            {
                if (_SwatchOrange100 == null)
                {
                    _SwatchOrange100 = CreateBrush("#FFD3BA");
                }
                return _SwatchOrange100;
            }
            set
            {
                _SwatchOrange100 = value;
            }
        }

        public static Brush SwatchOrange000
        {
            get
            {
                if (_SwatchOrange000 == null)
                {
                    // #FFEFE6 is the lightest orange step.
                    _SwatchOrange000 = CreateBrush("#FFEFE6");
                }
                return _SwatchOrange000;
            }
            set
            {
                _SwatchOrange000 = value;
            }
        }

        /// <summary>
        /// Vivid orange uses the same numbering. #841003 is its 900 step, the darkest.
        /// </summary>
        public static Brush SwatchOrangeVivid900
        {
            get
            {
                if (_SwatchOrangeVivid900 == null)
                {
                    // #841003 has red 0x84, green 0x10 and blue 0x03.
                    _SwatchOrangeVivid900 = CreateBrush("#841003");
                }
                return _SwatchOrangeVivid900;
            }
            // Like every swatch setter, this stores the value as given. Setting null brings back
            // #841003 on the next read.
            set
            {
                _SwatchOrangeVivid900 = value;
            }
        }

        #endregion
        #endregion
        #endregion
    }
}
