namespace ixdeMex.Framework.WPF.Controls.Helpers
{
    /// <summary>
    /// The shapes ShapeDrawingHelper draws.
    /// </summary>
    public enum DrawingShape
    {
        Circle,
        Square,
        Diamond,
        TriangleUp,
        TriangleDown,
        TriangleLeft,
        TriangleRight
    }
}
