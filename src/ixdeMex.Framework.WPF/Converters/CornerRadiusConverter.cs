/*
 * Builds a CornerRadius that keeps only the corners named in the string parameter and sets every
 * other corner to zero, so one shared radius can round just some corners of adjacent elements.
 * Non-CornerRadius values and non-string parameters pass through untouched.
 */
using System;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows;
using Microsoft.VisualBasic.CompilerServices;

namespace ixdeMex.Framework.WPF.Converters;

public class CornerRadiusConverter : MarkupExtensionConverter<CornerRadiusConverter>
{
    public CornerRadiusConverter() : base()
    {
    }

    public override object Convert(object value, Type targetType, object parameter, CultureInfo culture)
    {
        if (value is CornerRadius && parameter is string)
        {
            var cornerRadius = (CornerRadius)value;

            // Codes are two-letter corner tags (TL, TR, BR, BL) joined in a fixed order, and the
            // match is exact and case-sensitive. For example, "BRTL" or "tl" is not matched and
            // falls to the default branch.
            switch ((string)parameter ?? "")
            {
                case "TL":
                    {
                        return new CornerRadius(cornerRadius.TopLeft, 0, 0, 0);
                    }

                case "TR":
                    {
                        return new CornerRadius(0, cornerRadius.TopRight, 0, 0);
                    }

                case "BR":
                    {
                        return new CornerRadius(0, 0, cornerRadius.BottomRight, 0);
                    }

                case "BL":
                    {
                        return new CornerRadius(0, 0, 0, cornerRadius.BottomLeft);
                    }

                // For example, a radius of (4,5,6,7) with "TLBR" gives (4,0,6,0), which keeps the
                // opposite top-left and bottom-right corners.
                case "TLBR":
                    {
                        return new CornerRadius(cornerRadius.TopLeft, 0, cornerRadius.BottomRight, 0);
                    }

                case "TRBL":
                    {
                        return new CornerRadius(0, cornerRadius.TopRight, 0, cornerRadius.BottomLeft);
                    }

                case "TLTR":
                    {
                        return new CornerRadius(cornerRadius.TopLeft, cornerRadius.TopRight, 0, 0);
                    }

                case "TRBR":
                    {
                        return new CornerRadius(0, cornerRadius.TopRight, cornerRadius.BottomRight, 0);
                    }

                case "BRBL":
                    {
                        return new CornerRadius(0, 0, cornerRadius.BottomRight, cornerRadius.BottomLeft);
                    }

                case "TLBL":
                    {
                        return new CornerRadius(cornerRadius.TopLeft, 0, 0, cornerRadius.BottomLeft);
                    }

                // The three-letter-pair codes keep three corners and zero the one left out. For
                // example, (4,5,6,7) with "TLTRBR" gives (4,5,6,0).
                case "TLTRBR":
                    {
                        return new CornerRadius(cornerRadius.TopLeft, cornerRadius.TopRight, cornerRadius.BottomRight, 0);
                    }

                case "TRBRBL":
                    {
                        return new CornerRadius(0, cornerRadius.TopRight, cornerRadius.BottomRight, cornerRadius.BottomLeft);
                    }

                case "TLBRBL":
                    {
                        return new CornerRadius(cornerRadius.TopLeft, 0, cornerRadius.BottomRight, cornerRadius.BottomLeft);
                    }

                case "TLTRBL":
                    {
                        return new CornerRadius(cornerRadius.TopLeft, cornerRadius.TopRight, 0, cornerRadius.BottomLeft);
                    }

                // An unknown code, including an empty string, returns the whole radius with all
                // four corners kept.
                default:
                    {
                        return cornerRadius;
                    }
            }
        }

        return value;
    }
}
