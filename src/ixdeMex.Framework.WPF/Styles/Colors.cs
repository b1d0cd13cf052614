/*
 * Holds a fixed palette of opaque WPF colours in 30 families, each with exactly ten shades
 * suffixed 900, 800 and so on down to 000, every one built from three sRGB bytes by Color.FromRgb.
 * The fields are static readonly, so the type initializer sets all of them the first time any
 * member of Colors is read. No field reads another, so their textual order carries no meaning.
 * There is no other state and no call order to keep; a caller that reads a field gets its own copy
 * of the Color struct.
 */
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Styles
{
    /// <summary>
    /// The swatch colours by name: each member is the colour of the Brushes swatch of the same
    /// name (Red900 is the colour of Brushes.SwatchRed900). Brushes keys its swatch lookup on
    /// these names.
    /// </summary>
    public static class Colors
    {
        /// <summary>
        /// Color.FromRgb takes red, green and blue bytes and fixes alpha at 255, so every member
        /// here is fully opaque; Red900 is red 97, green 4, blue 4. The enclosing namespace
        /// declares its own Colors, so code inside it binds Colors to this class rather than to
        /// System.Windows.Media.Colors. A file that imports both namespaces gets an ambiguous-name
        /// error on Colors and must qualify one of them.
        /// </summary>
        public static readonly Color Red900 = Color.FromRgb(0x61, 0x04, 0x04);
        /// <summary>
        /// Color is a mutable struct and these fields are readonly, so writing Red800.R = 0 does
        /// not compile. To tint a shade, copy it into a local and change the copy; the palette
        /// itself stays as it is.
        /// </summary>
        public static readonly Color Red800 = Color.FromRgb(0x78, 0x0A, 0x0A);
        public static readonly Color Red700 = Color.FromRgb(0x91, 0x11, 0x11);
        public static readonly Color Red600 = Color.FromRgb(0xA6, 0x1B, 0x1B);
        public static readonly Color Red500 = Color.FromRgb(0xBA, 0x25, 0x25);
        public static readonly Color Red400 = Color.FromRgb(0xD6, 0x45, 0x45);
        public static readonly Color Red300 = Color.FromRgb(0xE6, 0x6A, 0x6A);
        public static readonly Color Red200 = Color.FromRgb(0xF2, 0x9B, 0x9B);
        public static readonly Color Red100 = Color.FromRgb(0xFA, 0xCD, 0xCD);
        /// <summary>
        /// In this family the shades run from dark at 900 to light at 000: the red byte climbs 97,
        /// 120, 145 and on up to 255 here, where Red000 is red 255, green 238, blue 238.
        /// </summary>
        public static readonly Color Red000 = Color.FromRgb(0xFF, 0xEE, 0xEE);

        /// <summary>
        /// Each vivid family sits beside its plain family with the same ten suffixes. At shade 900,
        /// RedVivid is red 97, green 3, blue 22, against Red900's 97, 4, 4, so the same red byte
        /// carries a different blue.
        /// </summary>
        public static readonly Color RedVivid900 = Color.FromRgb(0x61, 0x03, 0x16);
        public static readonly Color RedVivid800 = Color.FromRgb(0x8A, 0x04, 0x1A);
        public static readonly Color RedVivid700 = Color.FromRgb(0xAB, 0x09, 0x1E);
        public static readonly Color RedVivid600 = Color.FromRgb(0xCF, 0x11, 0x24);
        public static readonly Color RedVivid500 = Color.FromRgb(0xE1, 0x2D, 0x39);
        public static readonly Color RedVivid400 = Color.FromRgb(0xEF, 0x4E, 0x4E);
        public static readonly Color RedVivid300 = Color.FromRgb(0xF8, 0x6A, 0x6A);
        public static readonly Color RedVivid200 = Color.FromRgb(0xFF, 0x9B, 0x9B);
        public static readonly Color RedVivid100 = Color.FromRgb(0xFF, 0xBD, 0xBD);
        public static readonly Color RedVivid000 = Color.FromRgb(0xFF, 0xE3, 0xE3);

        /// <summary>
        /// Orange500 traces as bytes 0xC6, 0x5D, 0x21, that is red 198, green 93, blue 33. It is
        /// the middle step by name only: nothing here computes one shade from another, and each
        /// byte triple is written out as it stands.
        /// </summary>
        public static readonly Color Orange900 = Color.FromRgb(0x57, 0x25, 0x08);
        public static readonly Color Orange800 = Color.FromRgb(0x77, 0x34, 0x0D);
        public static readonly Color Orange700 = Color.FromRgb(0x8C, 0x3D, 0x10);
        public static readonly Color Orange600 = Color.FromRgb(0xAB, 0x4E, 0x19);
        public static readonly Color Orange500 = Color.FromRgb(0xC6, 0x5D, 0x21);
        public static readonly Color Orange400 = Color.FromRgb(0xE6, 0x76, 0x35);
        public static readonly Color Orange300 = Color.FromRgb(0xEF, 0x8E, 0x58);
        public static readonly Color Orange200 = Color.FromRgb(0xFA, 0xB3, 0x8B);
        public static readonly Color Orange100 = Color.FromRgb(0xFF, 0xD3, 0xBA);
        public static readonly Color Orange000 = Color.FromRgb(0xFF, 0xEF, 0xE6);

        /// <summary>
        /// OrangeVivid900 is red 132, green 16, blue 3, while Orange900 is 87, 37, 8. A shade
        /// number therefore names a position in a family's own list, not a shared brightness, and
        /// two families at the same number can differ widely.
        /// </summary>
        public static readonly Color OrangeVivid900 = Color.FromRgb(0x84, 0x10, 0x03);
        public static readonly Color OrangeVivid800 = Color.FromRgb(0xAD, 0x1D, 0x07);
        public static readonly Color OrangeVivid700 = Color.FromRgb(0xC5, 0x27, 0x07);
        public static readonly Color OrangeVivid600 = Color.FromRgb(0xDE, 0x3A, 0x11);
        public static readonly Color OrangeVivid500 = Color.FromRgb(0xF3, 0x56, 0x27);
        public static readonly Color OrangeVivid400 = Color.FromRgb(0xF9, 0x70, 0x3E);
        public static readonly Color OrangeVivid300 = Color.FromRgb(0xFF, 0x94, 0x66);
        public static readonly Color OrangeVivid200 = Color.FromRgb(0xFF, 0xB0, 0x88);
        public static readonly Color OrangeVivid100 = Color.FromRgb(0xFF, 0xD0, 0xB5);
        public static readonly Color OrangeVivid000 = Color.FromRgb(0xFF, 0xE8, 0xD9);

        /// <summary>
        /// Yellow900 is red 81, green 60, blue 6, with blue the lowest byte at the dark end; the
        /// family ends at Yellow000, which is 255, 250, 235.
        /// </summary>
        public static readonly Color Yellow900 = Color.FromRgb(0x51, 0x3C, 0x06);
        public static readonly Color Yellow800 = Color.FromRgb(0x7C, 0x5E, 0x10);
        public static readonly Color Yellow700 = Color.FromRgb(0xA2, 0x7C, 0x1A);
        public static readonly Color Yellow600 = Color.FromRgb(0xC9, 0x9A, 0x2E);
        public static readonly Color Yellow500 = Color.FromRgb(0xE9, 0xB9, 0x49);
        public static readonly Color Yellow400 = Color.FromRgb(0xF7, 0xD0, 0x70);
        public static readonly Color Yellow300 = Color.FromRgb(0xF9, 0xDA, 0x8B);
        public static readonly Color Yellow200 = Color.FromRgb(0xF8, 0xE3, 0xA3);
        public static readonly Color Yellow100 = Color.FromRgb(0xFC, 0xEF, 0xC7);
        public static readonly Color Yellow000 = Color.FromRgb(0xFF, 0xFA, 0xEB);

        /// <summary>
        /// YellowVivid900 is red 141, green 43, blue 11, so the dark end of this family leans
        /// towards red before YellowVivid000 reaches 255, 251, 234.
        /// </summary>
        public static readonly Color YellowVivid900 = Color.FromRgb(0x8D, 0x2B, 0x0B);
        public static readonly Color YellowVivid800 = Color.FromRgb(0xB4, 0x4D, 0x12);
        public static readonly Color YellowVivid700 = Color.FromRgb(0xCB, 0x6E, 0x17);
        public static readonly Color YellowVivid600 = Color.FromRgb(0xDE, 0x91, 0x1D);
        public static readonly Color YellowVivid500 = Color.FromRgb(0xF0, 0xB4, 0x29);
        public static readonly Color YellowVivid400 = Color.FromRgb(0xF7, 0xC9, 0x48);
        public static readonly Color YellowVivid300 = Color.FromRgb(0xFA, 0xDB, 0x5F);
        public static readonly Color YellowVivid200 = Color.FromRgb(0xFC, 0xE5, 0x88);
        public static readonly Color YellowVivid100 = Color.FromRgb(0xFF, 0xF3, 0xC4);
        public static readonly Color YellowVivid000 = Color.FromRgb(0xFF, 0xFB, 0xEA);

        /// <summary>
        /// LimeGreen900 is 43, 64, 5 and LimeGreen000 is 242, 253, 224, so green is the largest
        /// byte at both ends of this family.
        /// </summary>
        public static readonly Color LimeGreen900 = Color.FromRgb(0x2B, 0x40, 0x05);
        public static readonly Color LimeGreen800 = Color.FromRgb(0x42, 0x60, 0x0C);
        public static readonly Color LimeGreen700 = Color.FromRgb(0x50, 0x77, 0x12);
        public static readonly Color LimeGreen600 = Color.FromRgb(0x63, 0x92, 0x1A);
        public static readonly Color LimeGreen500 = Color.FromRgb(0x7B, 0xB0, 0x26);
        public static readonly Color LimeGreen400 = Color.FromRgb(0x94, 0xC8, 0x43);
        public static readonly Color LimeGreen300 = Color.FromRgb(0xAB, 0xDB, 0x5E);
        public static readonly Color LimeGreen200 = Color.FromRgb(0xC7, 0xEA, 0x8F);
        public static readonly Color LimeGreen100 = Color.FromRgb(0xE2, 0xF7, 0xC2);
        public static readonly Color LimeGreen000 = Color.FromRgb(0xF2, 0xFD, 0xE0);

        /// <summary>
        /// LimeGreenVivid200 and LimeGreenVivid100 both hold the green byte at 0xFF, so the lighter
        /// steps after 200 can only raise red and blue: LimeGreenVivid000 is 248, 255, 237.
        /// </summary>
        public static readonly Color LimeGreenVivid900 = Color.FromRgb(0x1E, 0x53, 0x03);
        public static readonly Color LimeGreenVivid800 = Color.FromRgb(0x2E, 0x7B, 0x06);
        public static readonly Color LimeGreenVivid700 = Color.FromRgb(0x39, 0x97, 0x09);
        public static readonly Color LimeGreenVivid600 = Color.FromRgb(0x5C, 0xB7, 0x0B);
        public static readonly Color LimeGreenVivid500 = Color.FromRgb(0x6C, 0xD4, 0x10);
        public static readonly Color LimeGreenVivid400 = Color.FromRgb(0x8D, 0xED, 0x2D);
        public static readonly Color LimeGreenVivid300 = Color.FromRgb(0xAF, 0xF7, 0x5C);
        public static readonly Color LimeGreenVivid200 = Color.FromRgb(0xCA, 0xFF, 0x84);
        public static readonly Color LimeGreenVivid100 = Color.FromRgb(0xE6, 0xFF, 0xBF);
        public static readonly Color LimeGreenVivid000 = Color.FromRgb(0xF8, 0xFF, 0xED);

        /// <summary>
        /// Green900 is red 5, green 64, blue 10. These members are static readonly rather than
        /// const because C# const is limited to primitive types, enums and strings, and a Color
        /// must come from a FromRgb call at type initialization. Since they are not const, other
        /// assemblies read the bytes at run time instead of copying them in when they compile, so a
        /// byte changed here takes effect without rebuilding callers.
        /// </summary>
        public static readonly Color Green900 = Color.FromRgb(0x05, 0x40, 0x0A);
        public static readonly Color Green800 = Color.FromRgb(0x0E, 0x58, 0x14);
        public static readonly Color Green700 = Color.FromRgb(0x20, 0x72, 0x27);
        public static readonly Color Green600 = Color.FromRgb(0x2F, 0x81, 0x32);
        public static readonly Color Green500 = Color.FromRgb(0x3F, 0x91, 0x42);
        public static readonly Color Green400 = Color.FromRgb(0x57, 0xAE, 0x5B);
        public static readonly Color Green300 = Color.FromRgb(0x7B, 0xC4, 0x7F);
        public static readonly Color Green200 = Color.FromRgb(0xA3, 0xD9, 0xA5);
        public static readonly Color Green100 = Color.FromRgb(0xC1, 0xEA, 0xC5);
        public static readonly Color Green000 = Color.FromRgb(0xE3, 0xF9, 0xE5);

        public static readonly Color GreenVivid900 = Color.FromRgb(0x01, 0x48, 0x07);
        public static readonly Color GreenVivid800 = Color.FromRgb(0x07, 0x60, 0x0E);
        public static readonly Color GreenVivid700 = Color.FromRgb(0x0E, 0x78, 0x17);
        public static readonly Color GreenVivid600 = Color.FromRgb(0x0F, 0x86, 0x13);
        public static readonly Color GreenVivid500 = Color.FromRgb(0x18, 0x98, 0x1D);
        public static readonly Color GreenVivid400 = Color.FromRgb(0x31, 0xB2, 0x37);
        public static readonly Color GreenVivid300 = Color.FromRgb(0x51, 0xCA, 0x58);
        public static readonly Color GreenVivid200 = Color.FromRgb(0x91, 0xE6, 0x97);
        public static readonly Color GreenVivid100 = Color.FromRgb(0xC1, 0xF2, 0xC7);
        /// <summary>
        /// GreenVivid000 holds the same bytes as Green000: 227, 249, 229. Color compares by value,
        /// so the two are equal, and a lookup from colour back to name cannot tell them apart. Each
        /// is still its own field, so editing one leaves the other unchanged.
        /// </summary>
        public static readonly Color GreenVivid000 = Color.FromRgb(0xE3, 0xF9, 0xE5);

        /// <summary>
        /// Teal900 is red 1, green 77, blue 64 and Teal000 is 239, 252, 246, so green leads blue at
        /// both ends of this family.
        /// </summary>
        public static readonly Color Teal900 = Color.FromRgb(0x01, 0x4D, 0x40);
        public static readonly Color Teal800 = Color.FromRgb(0x0C, 0x6B, 0x58);
        public static readonly Color Teal700 = Color.FromRgb(0x14, 0x7D, 0x64);
        public static readonly Color Teal600 = Color.FromRgb(0x19, 0x94, 0x73);
        public static readonly Color Teal500 = Color.FromRgb(0x27, 0xAB, 0x83);
        public static readonly Color Teal400 = Color.FromRgb(0x3E, 0xBD, 0x93);
        public static readonly Color Teal300 = Color.FromRgb(0x65, 0xD6, 0xAD);
        public static readonly Color Teal200 = Color.FromRgb(0x8E, 0xED, 0xC7);
        public static readonly Color Teal100 = Color.FromRgb(0xC6, 0xF7, 0xE2);
        public static readonly Color Teal000 = Color.FromRgb(0xEF, 0xFC, 0xF6);

        /// <summary>
        /// TealVivid900 is red 0, green 68, blue 64. A zero byte is an ordinary in-range value for
        /// FromRgb, and the colour is still fully opaque.
        /// </summary>
        public static readonly Color TealVivid900 = Color.FromRgb(0x00, 0x44, 0x40);
        public static readonly Color TealVivid800 = Color.FromRgb(0x01, 0x64, 0x57);
        public static readonly Color TealVivid700 = Color.FromRgb(0x04, 0x82, 0x71);
        public static readonly Color TealVivid600 = Color.FromRgb(0x07, 0x9A, 0x82);
        public static readonly Color TealVivid500 = Color.FromRgb(0x17, 0xB8, 0x97);
        public static readonly Color TealVivid400 = Color.FromRgb(0x2D, 0xCC, 0xA7);
        public static readonly Color TealVivid300 = Color.FromRgb(0x5F, 0xE3, 0xC0);
        public static readonly Color TealVivid200 = Color.FromRgb(0x8E, 0xED, 0xD1);
        public static readonly Color TealVivid100 = Color.FromRgb(0xC6, 0xF7, 0xE9);
        public static readonly Color TealVivid000 = Color.FromRgb(0xF0, 0xFC, 0xF9);

        /// <summary>
        /// Cyan900 is red 4, green 78, blue 84 and Cyan000 is 224, 252, 255, so here blue leads
        /// green at both ends, the other way round from Teal.
        /// </summary>
        public static readonly Color Cyan900 = Color.FromRgb(0x04, 0x4E, 0x54);
        public static readonly Color Cyan800 = Color.FromRgb(0x0A, 0x6C, 0x74);
        public static readonly Color Cyan700 = Color.FromRgb(0x0E, 0x7C, 0x86);
        public static readonly Color Cyan600 = Color.FromRgb(0x14, 0x91, 0x9B);
        public static readonly Color Cyan500 = Color.FromRgb(0x2C, 0xB1, 0xBC);
        public static readonly Color Cyan400 = Color.FromRgb(0x38, 0xBE, 0xC9);
        public static readonly Color Cyan300 = Color.FromRgb(0x54, 0xD1, 0xDB);
        public static readonly Color Cyan200 = Color.FromRgb(0x87, 0xEA, 0xF2);
        public static readonly Color Cyan100 = Color.FromRgb(0xBE, 0xF8, 0xFD);
        public static readonly Color Cyan000 = Color.FromRgb(0xE0, 0xFC, 0xFF);

        /// <summary>
        /// CyanVivid500 is red 28, green 212, blue 212, with green and blue equal. The shades on
        /// either side tip in opposite directions: 600 is 15, 181, 186 and 400 is 58, 231, 225.
        /// </summary>
        public static readonly Color CyanVivid900 = Color.FromRgb(0x05, 0x60, 0x6E);
        public static readonly Color CyanVivid800 = Color.FromRgb(0x07, 0x81, 0x8F);
        public static readonly Color CyanVivid700 = Color.FromRgb(0x09, 0x9A, 0xA4);
        public static readonly Color CyanVivid600 = Color.FromRgb(0x0F, 0xB5, 0xBA);
        public static readonly Color CyanVivid500 = Color.FromRgb(0x1C, 0xD4, 0xD4);
        public static readonly Color CyanVivid400 = Color.FromRgb(0x3A, 0xE7, 0xE1);
        public static readonly Color CyanVivid300 = Color.FromRgb(0x62, 0xF4, 0xEB);
        public static readonly Color CyanVivid200 = Color.FromRgb(0x92, 0xFD, 0xF2);
        public static readonly Color CyanVivid100 = Color.FromRgb(0xC1, 0xFE, 0xF6);
        public static readonly Color CyanVivid000 = Color.FromRgb(0xE1, 0xFC, 0xF8);

        /// <summary>
        /// LightBlue900 is red 11, green 79, blue 113, and LightBlue000 is 235, 248, 255.
        /// </summary>
        public static readonly Color LightBlue900 = Color.FromRgb(0x0B, 0x4F, 0x71);
        public static readonly Color LightBlue800 = Color.FromRgb(0x16, 0x60, 0x86);
        public static readonly Color LightBlue700 = Color.FromRgb(0x1D, 0x6F, 0x98);
        public static readonly Color LightBlue600 = Color.FromRgb(0x2D, 0x83, 0xAE);
        public static readonly Color LightBlue500 = Color.FromRgb(0x39, 0x94, 0xC1);
        public static readonly Color LightBlue400 = Color.FromRgb(0x55, 0xAA, 0xD4);
        public static readonly Color LightBlue300 = Color.FromRgb(0x7C, 0xC1, 0xE4);
        public static readonly Color LightBlue200 = Color.FromRgb(0xA7, 0xD8, 0xF0);
        public static readonly Color LightBlue100 = Color.FromRgb(0xD1, 0xEE, 0xFC);
        public static readonly Color LightBlue000 = Color.FromRgb(0xEB, 0xF8, 0xFF);

        /// <summary>
        /// LightBlueVivid100 and LightBlueVivid000 both hold blue at 255, so only red and green
        /// change in the last step, going from 179, 236 to 227, 248.
        /// </summary>
        public static readonly Color LightBlueVivid900 = Color.FromRgb(0x03, 0x53, 0x88);
        public static readonly Color LightBlueVivid800 = Color.FromRgb(0x0B, 0x69, 0xA3);
        public static readonly Color LightBlueVivid700 = Color.FromRgb(0x12, 0x7F, 0xBF);
        public static readonly Color LightBlueVivid600 = Color.FromRgb(0x19, 0x92, 0xD4);
        public static readonly Color LightBlueVivid500 = Color.FromRgb(0x2B, 0xB0, 0xED);
        public static readonly Color LightBlueVivid400 = Color.FromRgb(0x40, 0xC3, 0xF7);
        public static readonly Color LightBlueVivid300 = Color.FromRgb(0x5E, 0xD0, 0xFA);
        public static readonly Color LightBlueVivid200 = Color.FromRgb(0x81, 0xDE, 0xFD);
        public static readonly Color LightBlueVivid100 = Color.FromRgb(0xB3, 0xEC, 0xFF);
        public static readonly Color LightBlueVivid000 = Color.FromRgb(0xE3, 0xF8, 0xFF);

        /// <summary>
        /// Blue900 is red 0, green 62, blue 107, and Blue500 is 38, 128, 194.
        /// </summary>
        public static readonly Color Blue900 = Color.FromRgb(0x00, 0x3E, 0x6B);
        public static readonly Color Blue800 = Color.FromRgb(0x0A, 0x55, 0x8C);
        public static readonly Color Blue700 = Color.FromRgb(0x0F, 0x60, 0x9B);
        public static readonly Color Blue600 = Color.FromRgb(0x18, 0x6F, 0xAF);
        public static readonly Color Blue500 = Color.FromRgb(0x26, 0x80, 0xC2);
        public static readonly Color Blue400 = Color.FromRgb(0x40, 0x98, 0xD7);
        public static readonly Color Blue300 = Color.FromRgb(0x62, 0xB0, 0xE8);
        public static readonly Color Blue200 = Color.FromRgb(0x84, 0xC5, 0xF4);
        public static readonly Color Blue100 = Color.FromRgb(0xB6, 0xE0, 0xFE);
        public static readonly Color Blue000 = Color.FromRgb(0xDC, 0xEE, 0xFB);

        /// <summary>
        /// BlueVivid900 is red 0, green 33, blue 89, with no byte higher than Blue900's 0, 62, 107.
        /// </summary>
        public static readonly Color BlueVivid900 = Color.FromRgb(0x00, 0x21, 0x59);
        public static readonly Color BlueVivid800 = Color.FromRgb(0x01, 0x33, 0x7D);
        public static readonly Color BlueVivid700 = Color.FromRgb(0x03, 0x44, 0x9E);
        public static readonly Color BlueVivid600 = Color.FromRgb(0x05, 0x52, 0xB5);
        public static readonly Color BlueVivid500 = Color.FromRgb(0x09, 0x67, 0xD2);
        public static readonly Color BlueVivid400 = Color.FromRgb(0x21, 0x86, 0xEB);
        public static readonly Color BlueVivid300 = Color.FromRgb(0x47, 0xA3, 0xF3);
        public static readonly Color BlueVivid200 = Color.FromRgb(0x7C, 0xC4, 0xFA);
        public static readonly Color BlueVivid100 = Color.FromRgb(0xBA, 0xE3, 0xFF);
        public static readonly Color BlueVivid000 = Color.FromRgb(0xE6, 0xF6, 0xFF);

        /// <summary>
        /// Indigo900 is red 25, green 33, blue 108, and Indigo000 is 224, 232, 249.
        /// </summary>
        public static readonly Color Indigo900 = Color.FromRgb(0x19, 0x21, 0x6C);
        public static readonly Color Indigo800 = Color.FromRgb(0x2D, 0x3A, 0x8C);
        public static readonly Color Indigo700 = Color.FromRgb(0x35, 0x46, 0x9C);
        public static readonly Color Indigo600 = Color.FromRgb(0x40, 0x55, 0xA8);
        public static readonly Color Indigo500 = Color.FromRgb(0x4C, 0x63, 0xB6);
        public static readonly Color Indigo400 = Color.FromRgb(0x64, 0x7A, 0xCB);
        public static readonly Color Indigo300 = Color.FromRgb(0x7B, 0x93, 0xDB);
        public static readonly Color Indigo200 = Color.FromRgb(0x98, 0xAE, 0xEB);
        public static readonly Color Indigo100 = Color.FromRgb(0xBE, 0xD0, 0xF7);
        public static readonly Color Indigo000 = Color.FromRgb(0xE0, 0xE8, 0xF9);

        /// <summary>
        /// IndigoVivid500 is red 34, green 81, blue 204, against Indigo500 at 76, 99, 182, so at
        /// this shade the vivid row trades red and green for blue.
        /// </summary>
        public static readonly Color IndigoVivid900 = Color.FromRgb(0x06, 0x11, 0x78);
        public static readonly Color IndigoVivid800 = Color.FromRgb(0x0B, 0x1D, 0x96);
        public static readonly Color IndigoVivid700 = Color.FromRgb(0x13, 0x2D, 0xAD);
        public static readonly Color IndigoVivid600 = Color.FromRgb(0x1D, 0x3D, 0xBF);
        public static readonly Color IndigoVivid500 = Color.FromRgb(0x22, 0x51, 0xCC);
        public static readonly Color IndigoVivid400 = Color.FromRgb(0x3A, 0x66, 0xDB);
        public static readonly Color IndigoVivid300 = Color.FromRgb(0x5E, 0x8A, 0xEE);
        public static readonly Color IndigoVivid200 = Color.FromRgb(0x88, 0xB1, 0xFC);
        public static readonly Color IndigoVivid100 = Color.FromRgb(0xB0, 0xD0, 0xFF);
        public static readonly Color IndigoVivid000 = Color.FromRgb(0xD9, 0xE8, 0xFF);

        /// <summary>
        /// Purple900 is red 36, green 7, blue 84, and Purple000 is 234, 226, 248.
        /// </summary>
        public static readonly Color Purple900 = Color.FromRgb(0x24, 0x07, 0x54);
        public static readonly Color Purple800 = Color.FromRgb(0x34, 0x12, 0x6F);
        public static readonly Color Purple700 = Color.FromRgb(0x42, 0x19, 0x87);
        public static readonly Color Purple600 = Color.FromRgb(0x51, 0x27, 0x9B);
        public static readonly Color Purple500 = Color.FromRgb(0x65, 0x3C, 0xAD);
        public static readonly Color Purple400 = Color.FromRgb(0x72, 0x4B, 0xB7);
        public static readonly Color Purple300 = Color.FromRgb(0x86, 0x62, 0xC7);
        public static readonly Color Purple200 = Color.FromRgb(0xA0, 0x81, 0xD9);
        public static readonly Color Purple100 = Color.FromRgb(0xCF, 0xBC, 0xF2);
        public static readonly Color Purple000 = Color.FromRgb(0xEA, 0xE2, 0xF8);

        /// <summary>
        /// PurpleVivid200 is red 185, green 144, blue 255, with blue at its full byte value.
        /// </summary>
        public static readonly Color PurpleVivid900 = Color.FromRgb(0x44, 0x05, 0x6E);
        public static readonly Color PurpleVivid800 = Color.FromRgb(0x58, 0x0A, 0x94);
        public static readonly Color PurpleVivid700 = Color.FromRgb(0x69, 0x0C, 0xB0);
        public static readonly Color PurpleVivid600 = Color.FromRgb(0x7A, 0x0E, 0xCC);
        public static readonly Color PurpleVivid500 = Color.FromRgb(0x87, 0x19, 0xE0);
        public static readonly Color PurpleVivid400 = Color.FromRgb(0x94, 0x46, 0xED);
        public static readonly Color PurpleVivid300 = Color.FromRgb(0xA3, 0x68, 0xFC);
        public static readonly Color PurpleVivid200 = Color.FromRgb(0xB9, 0x90, 0xFF);
        public static readonly Color PurpleVivid100 = Color.FromRgb(0xDA, 0xC4, 0xFF);
        public static readonly Color PurpleVivid000 = Color.FromRgb(0xF2, 0xEB, 0xFE);

        /// <summary>
        /// Magenta900 is red 78, green 7, blue 84, and Magenta500 is 162, 61, 173.
        /// </summary>
        public static readonly Color Magenta900 = Color.FromRgb(0x4E, 0x07, 0x54);
        public static readonly Color Magenta800 = Color.FromRgb(0x67, 0x12, 0x70);
        public static readonly Color Magenta700 = Color.FromRgb(0x7C, 0x1A, 0x87);
        public static readonly Color Magenta600 = Color.FromRgb(0x90, 0x27, 0x9C);
        public static readonly Color Magenta500 = Color.FromRgb(0xA2, 0x3D, 0xAD);
        public static readonly Color Magenta400 = Color.FromRgb(0xAD, 0x4B, 0xB8);
        public static readonly Color Magenta300 = Color.FromRgb(0xBB, 0x61, 0xC7);
        public static readonly Color Magenta200 = Color.FromRgb(0xCE, 0x80, 0xD9);
        public static readonly Color Magenta100 = Color.FromRgb(0xEC, 0xBD, 0xF2);
        public static readonly Color Magenta000 = Color.FromRgb(0xF5, 0xE1, 0xF7);

        /// <summary>
        /// MagentaVivid400 is red 237, green 71, blue 237, with red and blue equal.
        /// </summary>
        public static readonly Color MagentaVivid900 = Color.FromRgb(0x6E, 0x05, 0x60);
        public static readonly Color MagentaVivid800 = Color.FromRgb(0x96, 0x08, 0x88);
        public static readonly Color MagentaVivid700 = Color.FromRgb(0xB3, 0x0B, 0xA3);
        public static readonly Color MagentaVivid600 = Color.FromRgb(0xCB, 0x10, 0xB8);
        public static readonly Color MagentaVivid500 = Color.FromRgb(0xE0, 0x19, 0xD0);
        public static readonly Color MagentaVivid400 = Color.FromRgb(0xED, 0x47, 0xED);
        public static readonly Color MagentaVivid300 = Color.FromRgb(0xF3, 0x68, 0xFC);
        public static readonly Color MagentaVivid200 = Color.FromRgb(0xF4, 0x8F, 0xFF);
        public static readonly Color MagentaVivid100 = Color.FromRgb(0xF8, 0xC4, 0xFE);
        public static readonly Color MagentaVivid000 = Color.FromRgb(0xFD, 0xEB, 0xFF);

        /// <summary>
        /// Pink900 is red 92, green 11, blue 51, and Pink000 is 255, 224, 240.
        /// </summary>
        public static readonly Color Pink900 = Color.FromRgb(0x5C, 0x0B, 0x33);
        public static readonly Color Pink800 = Color.FromRgb(0x78, 0x12, 0x44);
        public static readonly Color Pink700 = Color.FromRgb(0x9B, 0x1B, 0x5A);
        public static readonly Color Pink600 = Color.FromRgb(0xAD, 0x21, 0x67);
        public static readonly Color Pink500 = Color.FromRgb(0xC4, 0x2D, 0x78);
        public static readonly Color Pink400 = Color.FromRgb(0xDA, 0x4A, 0x91);
        public static readonly Color Pink300 = Color.FromRgb(0xE6, 0x68, 0xA7);
        public static readonly Color Pink200 = Color.FromRgb(0xF1, 0x91, 0xC1);
        public static readonly Color Pink100 = Color.FromRgb(0xFA, 0xB8, 0xD9);
        public static readonly Color Pink000 = Color.FromRgb(0xFF, 0xE0, 0xF0);

        /// <summary>
        /// PinkVivid900 is red 98, green 0, blue 66, with green at zero. From PinkVivid200 to
        /// PinkVivid000 red stays at 255 while green and blue rise.
        /// </summary>
        public static readonly Color PinkVivid900 = Color.FromRgb(0x62, 0x00, 0x42);
        public static readonly Color PinkVivid800 = Color.FromRgb(0x87, 0x05, 0x57);
        public static readonly Color PinkVivid700 = Color.FromRgb(0xA3, 0x06, 0x64);
        public static readonly Color PinkVivid600 = Color.FromRgb(0xBC, 0x0A, 0x6F);
        public static readonly Color PinkVivid500 = Color.FromRgb(0xDA, 0x12, 0x7D);
        public static readonly Color PinkVivid400 = Color.FromRgb(0xE8, 0x36, 0x8F);
        public static readonly Color PinkVivid300 = Color.FromRgb(0xF3, 0x64, 0xA2);
        public static readonly Color PinkVivid200 = Color.FromRgb(0xFF, 0x8C, 0xBA);
        public static readonly Color PinkVivid100 = Color.FromRgb(0xFF, 0xB8, 0xD2);
        public static readonly Color PinkVivid000 = Color.FromRgb(0xFF, 0xE3, 0xEC);

        /// <summary>
        /// In each of the ten BlueGrey members blue is above green and green is above red:
        /// BlueGrey900 is 16, 42, 67 and BlueGrey000 is 240, 244, 248.
        /// </summary>
        public static readonly Color BlueGrey900 = Color.FromRgb(0x10, 0x2A, 0x43);
        public static readonly Color BlueGrey800 = Color.FromRgb(0x24, 0x3B, 0x53);
        public static readonly Color BlueGrey700 = Color.FromRgb(0x33, 0x4E, 0x68);
        public static readonly Color BlueGrey600 = Color.FromRgb(0x48, 0x65, 0x81);
        public static readonly Color BlueGrey500 = Color.FromRgb(0x62, 0x7D, 0x98);
        public static readonly Color BlueGrey400 = Color.FromRgb(0x82, 0x9A, 0xB1);
        public static readonly Color BlueGrey300 = Color.FromRgb(0x9F, 0xB3, 0xC8);
        public static readonly Color BlueGrey200 = Color.FromRgb(0xBC, 0xCC, 0xDC);
        public static readonly Color BlueGrey100 = Color.FromRgb(0xD9, 0xE2, 0xEC);
        public static readonly Color BlueGrey000 = Color.FromRgb(0xF0, 0xF4, 0xF8);

        /// <summary>
        /// CoolGrey keeps the same order in every member, blue above green above red, with smaller
        /// gaps than BlueGrey at both ends: CoolGrey900 is 31, 41, 51 and CoolGrey000 is 245, 247,
        /// 250.
        /// </summary>
        public static readonly Color CoolGrey900 = Color.FromRgb(0x1F, 0x29, 0x33);
        public static readonly Color CoolGrey800 = Color.FromRgb(0x32, 0x3F, 0x4B);
        public static readonly Color CoolGrey700 = Color.FromRgb(0x3E, 0x4C, 0x59);
        public static readonly Color CoolGrey600 = Color.FromRgb(0x52, 0x60, 0x6D);
        public static readonly Color CoolGrey500 = Color.FromRgb(0x61, 0x6E, 0x7C);
        public static readonly Color CoolGrey400 = Color.FromRgb(0x7B, 0x87, 0x94);
        public static readonly Color CoolGrey300 = Color.FromRgb(0x9A, 0xA5, 0xB1);
        public static readonly Color CoolGrey200 = Color.FromRgb(0xCB, 0xD2, 0xD9);
        public static readonly Color CoolGrey100 = Color.FromRgb(0xE4, 0xE7, 0xEB);
        public static readonly Color CoolGrey000 = Color.FromRgb(0xF5, 0xF7, 0xFA);

        /// <summary>
        /// Every Grey member has equal red, green and blue bytes, so these greys carry no tint.
        /// Each byte rises from 34 at Grey900 to 247 at Grey000.
        /// </summary>
        public static readonly Color Grey900 = Color.FromRgb(0x22, 0x22, 0x22);
        public static readonly Color Grey800 = Color.FromRgb(0x3B, 0x3B, 0x3B);
        public static readonly Color Grey700 = Color.FromRgb(0x51, 0x51, 0x51);
        public static readonly Color Grey600 = Color.FromRgb(0x62, 0x62, 0x62);
        public static readonly Color Grey500 = Color.FromRgb(0x7E, 0x7E, 0x7E);
        public static readonly Color Grey400 = Color.FromRgb(0x9E, 0x9E, 0x9E);
        public static readonly Color Grey300 = Color.FromRgb(0xB1, 0xB1, 0xB1);
        public static readonly Color Grey200 = Color.FromRgb(0xCF, 0xCF, 0xCF);
        public static readonly Color Grey100 = Color.FromRgb(0xE1, 0xE1, 0xE1);
        public static readonly Color Grey000 = Color.FromRgb(0xF7, 0xF7, 0xF7);

        /// <summary>
        /// WarmGrey reverses the BlueGrey order: in each member red is above green and green is
        /// above blue. WarmGrey900 is 39, 36, 29 and WarmGrey000 is 250, 249, 247.
        /// </summary>
        public static readonly Color WarmGrey900 = Color.FromRgb(0x27, 0x24, 0x1D);
        public static readonly Color WarmGrey800 = Color.FromRgb(0x42, 0x3D, 0x33);
        public static readonly Color WarmGrey700 = Color.FromRgb(0x50, 0x4A, 0x40);
        public static readonly Color WarmGrey600 = Color.FromRgb(0x62, 0x5D, 0x52);
        public static readonly Color WarmGrey500 = Color.FromRgb(0x85, 0x7F, 0x72);
        public static readonly Color WarmGrey400 = Color.FromRgb(0xA3, 0x9E, 0x93);
        public static readonly Color WarmGrey300 = Color.FromRgb(0xB8, 0xB2, 0xA7);
        public static readonly Color WarmGrey200 = Color.FromRgb(0xD3, 0xCE, 0xC4);
        public static readonly Color WarmGrey100 = Color.FromRgb(0xE8, 0xE6, 0xE1);
        public static readonly Color WarmGrey000 = Color.FromRgb(0xFA, 0xF9, 0xF7);
    }
}
