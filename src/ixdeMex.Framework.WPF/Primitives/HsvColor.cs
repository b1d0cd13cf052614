namespace ixdeMex.Framework.WPF.Primitives
{
    /// <summary>
    /// A colour as hue (degrees, 0 to 360), saturation (0 to 1) and value (0 to 1); see
    /// ColorHelper.ConvertRgbToHsv.
    /// </summary>
    public struct HsvColor
    {
        public double H { get; set; }

        public double S { get; set; }

        public double V { get; set; }
    }
}
