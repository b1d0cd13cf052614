/*
 * Static color math on WPF Color values: parsing color strings, reading HSL-style lightness, hue
 * and saturation, picking a contrasting color by weighted luma, converting between RGB and HSV,
 * building a hue spectrum, and scaling or interpolating channels. The methods keep no state and
 * are independent, except that GenerateHsvSpectrum builds on ConvertHsvToRgb and the short
 * GetContrastColor overload forwards to the full one with white and black. The scaling, conversion
 * and interpolation methods cast their channel results inside checked expressions, so a value
 * outside 0..255 raises OverflowException instead of wrapping.
 */
using ixdeMex.Framework.WPF.Primitives;
using System;
using System.Collections.Generic;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Controls.Helpers
{

    /// <summary>
    /// Color helper class. Used for generation of color sets
    /// </summary>
    public static class ColorHelper
    {

        /// <summary>
        /// Gets color from hex string. 
        /// </summary>
        /// <param name="color">Color string</param>
        /// <returns>Color object</returns>
        public static Color FromHex(string color)
        {
            // Accepts any string WPF's ColorConverter understands, such as "#FF0000" or a named
            // color, and unboxes the returned object to Color.
            return (Color)ColorConverter.ConvertFromString(color);
        }

        /// <summary>
        /// Gets brightness
        /// </summary>
        /// <param name="color">color</param>
        /// <returns>Brightness</returns>
        public static float GetBrightness(Color color)
        {
            // Channels are scaled to 0..1 and the result is the midpoint of the largest and
            // smallest channel, e.g. (255,128,0) gives (1 + 0) / 2 = 0.5.
            float r = (color.R / 255.0f);
            float g = (color.G / 255.0f);
            float b = (color.B / 255.0f);

            float max, min;

            max = r;
            min = r;
            if (g > max)
            {
                max = g;
            }

            if (b > max)
            {
                max = b;
            }

            if (g < min)
            {
                min = g;
            }

            if (b < min)
            {
                min = b;
            }

            return (max + min) / 2;
        }

        /// <summary>
        /// Gets hue
        /// </summary>
        /// <param name="color"></param>
        /// <returns></returns>
        public static float GetHue(Color color)
        {
            // A gray has zero chroma, so returning here keeps the divisions by chroma below from
            // dividing by zero.
            if (color.R == color.G && color.G == color.B)
                return 0f; // 0 makes as no hue

            float normalizedR = color.R / 255.0f;
            float normalizedG = color.G / 255.0f;
            float normalizedB = color.B / 255.0f;

            float hue = 0f;
            float max, min;

            max = normalizedR;
            min = normalizedR;

            if (normalizedG > max)
            {
                max = normalizedG;
            }

            if (normalizedB > max)
            {
                max = normalizedB;
            }

            if (normalizedG < min)
            {
                min = normalizedG;
            }

            if (normalizedB < min)
            {
                min = normalizedB;
            }

            // Chroma is the spread between the largest and smallest channel; each branch below
            // places the hue in the 60-degree sector owned by the dominant channel, e.g.
            // (255,128,0) gives (0.502 - 0) / 1 = 0.502, then times 60 is about 30 degrees.
            var chroma = max - min;

            if (normalizedR == max)
                hue = (normalizedG - normalizedB) / chroma;
            else if (normalizedG == max)
                hue = 2.0f + (normalizedB - normalizedR) / chroma;
            else if (normalizedB == max)
                hue = 4.0f + (normalizedR - normalizedG) / chroma;

            hue *= 60;
            // Only the red-dominant branch can go negative, e.g. (255,0,128) gives -0.502 * 60 =
            // -30.1, which wraps to 329.9.
            if (hue < 0.0)
                hue += 360;

            return (float)hue;
        }

        /// <summary>
        /// Gets saturation
        /// </summary>
        /// <param name="color"></param>
        /// <returns></returns>
        public static float GetSaturation(Color color)
        {
            float r = (color.R / 255.0f);
            float g = (color.G / 255.0f);
            float b = (color.B / 255.0f);

            float max, min;

            max = r;
            min = r;
            if (g > max)
            {
                max = g;
            }

            if (b > max)
            {
                max = b;
            }

            if (g < min)
            {
                min = g;
            }

            if (b < min)
            {
                min = b;
            }

            // Equal extremes mean a gray, and returning 0 avoids a zero denominator below.
            if (max == min)
            {
                return 0f;
            }
            else if ((max + min) / 2 <= 0.5)
            {
                return (max - min) / (max + min);
            }

            return (max - min) / (2 - max - min);
        }

        /// <summary>
        /// Gets high-contrast color based on factor
        /// </summary>
        /// <param name="clr">Color to compare</param>
        /// <param name="factor">Contrast factor</param>
        /// <returns>Color with high contrast</returns>
        public static Color GetContrastColor(Color clr, double factor = 0.5)
        {
            // Uses white as the light choice and black as the dark choice.
            return GetContrastColor(clr, System.Windows.Media.Colors.White, System.Windows.Media.Colors.Black, factor);
        }

        /// <summary>
        /// Gets high-contrast color based on factor and predefined bright and dark colors
        /// </summary>
        /// <param name="clr">Color to compare</param>
        /// <param name="factor">Contrast factor</param>
        /// <param name="lightColor">Light color to use</param>
        /// <param name="darkColor">Dark color to use</param>
        /// <returns>Color with high contrast</returns>
        public static Color GetContrastColor(Color clr, Color lightColor, Color darkColor, double factor = 0.5)
        {
            // Despite the name, this value is one minus a weighted luma that counts green most and
            // blue least, so white gives 0 and black gives 1. Pure red (255,0,0) gives 1 - 76.2 /
            // 255 = 0.70, which is not below 0.5, so lightColor is returned.
            var lightness = 1d - ((0.299 * clr.R + 0.587 * clr.G + 0.114 * clr.B) / 255);
            var isLightColor = lightness < factor;
            return isLightColor ? darkColor : lightColor;
        }

        /// <summary>
        /// Determines whether specified color is light based on factor
        /// </summary>
        /// <param name="clr"></param>
        /// <param name="factor"></param>
        /// <returns>True of False</returns>
        public static bool IsLightColor(Color clr, double factor = 0.5)
        {
            // Same formula and comparison as GetContrastColor, so this is true exactly when that
            // method would return its dark color for the same factor.
            var lightness = 1d - ((0.299 * clr.R + 0.587 * clr.G + 0.114 * clr.B) / 255);
            return lightness < factor;
        }

        /// <summary>
        /// Converts RGB to HSV color mode
        /// </summary>
        /// <param name="r">Red</param>
        /// <param name="b">Blue</param>
        /// <param name="g">Green</param>
        /// <returns>HSV color mode</returns>
        public static HsvColor ConvertRgbToHsv(int r, int b, int g)
        {
            // The parameter order is r, b, g, so callers must pass blue second and green third.
            // Channels are expected in 0..255; H comes out in degrees in 0..360, and S and V come
            // out in 0..1.
            double h = 0d, s;
            double minComponent = Math.Min(Math.Min(r, g), b);
            double maxComponent = Math.Max(Math.Max(r, g), b);
            var delta = maxComponent - minComponent;

            // Black has no saturation, and this branch avoids dividing by a zero maximum.
            if(maxComponent == 0d)
            {
                s = 0d;
            }
            else
            {
                s = delta / maxComponent;
            }

            // Zero saturation means a gray whose hue is undefined, so hue is fixed at 0.
            if (s == 0d)
            {
                h = 0d;
            }
            else
            {
                if (r == maxComponent)
                {
                    // delta is a double, so the integer channel difference is divided in floating
                    // point. For example, (r=255, g=128, b=0) gives 128 / 255 = 0.502, which times
                    // 60 is about 30 degrees.
                    h = (g - b) / delta;
                }
                else if (g == maxComponent)
                {
                    h = 2d + (b - r) / delta;
                }
                else if (b == maxComponent)
                {
                    h = 4d + (r - g) / delta;
                }

                h *= 60d;
                if (h < 0.0d)
                {
                    h = h + 360d;
                }
            }

            return new HsvColor() { H = h, S = s, V = maxComponent / 255d };
        }

        /// <summary>
        /// Converts HSV to RGB color mode
        /// </summary>
        /// <param name="h">Hue</param>
        /// <param name="s">Saturation</param>
        /// <param name="v">Value</param>
        /// <returns></returns>
        public static Color ConvertHsvToRgb(double h, double s, double v)
        {
            // Expects h in degrees and s and v in 0..1; the result is always opaque.
            double r = 0d, g = 0d, b = 0d;

            // Zero saturation yields a gray whose channels all equal v.
            if (s == 0)
            {
                r = v;
                g = v;
                b = v;
            }
            else
            {
                // 360 is mapped to sector 0, the same as a hue of 0; any other hue is turned into
                // a sector number with a fractional part.
                if (h == 360d)
                {
                    h = 0d;
                }
                else
                {
                    h = h / 60d;
                }

                // i is the 60-degree sector and f is the position inside it. For h = 90: h becomes
                // 1.5, so i = 1 and f = 0.5; p = 0 and q = 0.5, and case 1 yields (q, v, p), which
                // gives (128,255,0).
                var i = (int)Math.Truncate(h);
                var f = h - i;

                var p = v * (1d - s);
                var q = v * (1d - s * f);
                var t = v * (1d - s * (1d - f));

                switch (i)
                {
                    case 0:
                        r = v;
                        g = t;
                        b = p;
                        break;
                    case 1:
                        r = q;
                        g = v;
                        b = p;
                        break;
                    case 2:
                        r = p;
                        g = v;
                        b = t;
                        break;
                    case 3:
                        r = p;
                        g = q;
                        b = v;
                        break;
                    case 4:
                        r = t;
                        g = p;
                        b = v;
                        break;
                    // Covers sector 5, from 300 up to 360 degrees, where red rises back to full.
                    default:
                        r = v;
                        g = p;
                        b = q;
                        break;
                }
            }

            // The checked context makes any channel rounded outside 0..255 throw rather than wrap.
            return checked(System.Windows.Media.Color.FromArgb(255, (byte)Math.Round(r * 255d), (byte)Math.Round(g * 255d), (byte)Math.Round(b * 255d)));
        }

        /// <summary>
        /// Generates HSV specrtum based on hue
        /// </summary>
        /// <returns>Color list</returns>
        public static List<Color> GenerateHsvSpectrum()
        {
            // The loop adds 29 hues from 0 to 336 degrees in 12-degree steps at full saturation
            // and value; 8 is only the starting capacity, and the list grows past it.
            var list = new List<Color>(8);
            for(var i = 0; i <= 28; i += 1)
            {
                list.Add(ConvertHsvToRgb(i * 12, 1d, 1d));
            }

            // Appends red again, so the 30-color list starts and ends on the same hue for a
            // seamless gradient.
            list.Add(ConvertHsvToRgb(0, 1d, 1d));
            return list;
        }

        /// <summary>
        /// Changes color lightness
        /// </summary>
        /// <param name="colour">Color to change</param>
        /// <param name="coef">Lightness coef</param>
        /// <returns></returns>
        public static Color ChangeLightness(Color colour, float coef)
        {
            // Scales each channel by coef and keeps alpha. A coefficient of 1.2 turns 200 into 240
            // but turns 230 into 276, which throws inside the checked cast.
            return checked(Color.FromArgb(colour.A, (byte)Math.Round(colour.R * coef), (byte)Math.Round(colour.G * coef), (byte)Math.Round(colour.B * coef)));
        }

        /// <summary>
        /// Changes color brightness
        /// </summary>
        /// <param name="sourceColor">Color to change</param>
        /// <param name="correctionFactor">Correction factor</param>
        /// <returns></returns>
        public static Color ChangeColorBrightness(Color sourceColor, float correctionFactor)
        {
            float red = sourceColor.R;
            float green = sourceColor.G;
            float blue = sourceColor.B;

            // A negative factor darkens toward black by scaling, e.g. -0.25 scales every channel
            // by 0.75, so 200 becomes 150.
            if (correctionFactor < 0)
            {
                correctionFactor = 1 + correctionFactor;
                red *= correctionFactor;
                green *= correctionFactor;
                blue *= correctionFactor;
            }
            else
            {
                // A positive factor moves each channel that fraction of the way toward 255, e.g.
                // 0.2 on 100 gives 155 * 0.2 + 100 = 131. Factors from -1 to 1 keep the channels
                // in 0..255.
                red = (255 - red) * correctionFactor + red;
                green = (255 - green) * correctionFactor + green;
                blue = (255 - blue) * correctionFactor + blue;
            }

            return checked(Color.FromArgb(sourceColor.A, (byte)Math.Round(red), (byte)Math.Round(green), (byte)Math.Round(blue)));
        }

        /// <summary>
        /// Gets color from gradient position
        /// </summary>
        /// <param name="startColor"></param>
        /// <param name="endColor"></param>
        /// <param name="position"></param>
        /// <param name="size"></param>
        /// <returns></returns>
        /// <remarks>
        /// Based on linear interpolation
        /// </remarks>
        public static Color ColorFromGradientPosition(Color startColor, Color endColor, int position, int size)
        {
            var startR = startColor.R;
            var endR = endColor.R;

            var startG = startColor.G;
            var endG = endColor.G;

            var startB = startColor.B;
            var endB = endColor.B;

            // Interpolation runs from endColor at position 0 to startColor at position == size.
            // With start R = 200, end R = 100, position 1 and size 4, the result is 100 +
            // round(100 * 1 / 4) = 125.
            var resultR = Math.Abs(endR + (int)Math.Round((double)(startR - endR) * position / size));
            var resultG = Math.Abs(endG + (int)Math.Round((double)(startG - endG) * position / size));
            var resultB = Math.Abs(endB + (int)Math.Round((double)(startB - endB) * position / size));

            return checked(Color.FromRgb((byte)resultR, (byte)resultG, (byte)resultB));
        }
    }

}
