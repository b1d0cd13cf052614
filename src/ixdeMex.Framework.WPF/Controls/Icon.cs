using System.Windows.Media;
using ixdeMex.Framework.WPF.Media;

namespace ixdeMex.Framework.WPF.Controls
{
    /// <summary>
    ///   Represents an icon
    /// </summary>
    public class Icon
    {
        /// <summary>
        ///   The unique key that identifies the Icon
        /// </summary>
        private object _Key;

        /// <summary>
        ///   The geometry command which represents the icon
        /// </summary>
        private Geometry _Data;

        /// <summary>
        ///   The fill of the geometry
        /// </summary>
        private Brush _Fill;

        /// <summary>
        ///   The width of the Icon
        /// </summary>
        private double _Width;

        /// <summary>
        ///   The height of the Icon
        /// </summary>
        private double _Height;

        /// <summary>
        ///   Specifies that new transform should be calculated
        /// </summary>
        private bool _RequiresUpdate;

        /// <summary>
        ///   Transformed icon
        /// </summary>
        private Geometry _TransformedGeometry;

        /// <summary>
        ///   Default constructor for Icon
        /// </summary>
        public Icon()
        {
            // Starts dirty so the first read of TransformedGeometry builds the transform. The flag
            // is cleared only in that getter and is set again when Data, Width or Height changes.
            _RequiresUpdate = true;
        }

        /// <summary>
        ///   Gets or Sets the key for the icon
        /// </summary>
        public object Key
        {
            get => _Key;
            set => _Key = value;
        }

        /// <summary>
        ///   Determines if the object has a key
        /// </summary>
        /// <value>The has key.</value>
        public bool HasKey => Key != null;

        /// <summary>
        ///   Gets or Sets the data
        /// </summary>
        public Geometry Data
        {
            get => _Data;
            set { _Data = value; _RequiresUpdate = true; }
        }

        /// <summary>
        ///   Gets or Sets the Fill
        /// </summary>
        public Brush Fill
        {
            get => _Fill;
            set => _Fill = value;
        }

        /// <summary>
        ///   Gets or sets the Width of the icon
        /// </summary>
        public double Width
        {
            get => _Width;
            set { _Width = value; _RequiresUpdate = true; }
        }

        /// <summary>
        ///   Gets or sets the Height of the Icon
        /// </summary>
        public double Height
        {
            get => _Height;
            set { _Height = value; _RequiresUpdate = true; }
        }

        /// <summary>
        ///   Transforms the geometry.
        /// </summary>
        internal Geometry TransformedGeometry
        {
            get
            {
                if (_RequiresUpdate)
                {
                    // Works on a clone so the transform is applied to a copy and Data itself keeps
                    // its own Transform. Data must be non-null here or this throws.
                    var pathToDraw = Data.CloneCurrentValue();
                    // Uniform stretch keeps the aspect ratio. For example, bounds of 10x20 fitted
                    // to a 32x32 size scale by 1.6 on both axes, giving 16x32.
                    var matrix = GeometryUtility.GetStretchMatrix(Stretch.Uniform,
                        0,
                        Size,
                        Data.Bounds);

                    pathToDraw.Transform = new MatrixTransform(matrix);

                    // The result is cached and reused on every later read until the flag is set
                    // again.
                    _TransformedGeometry = pathToDraw;
                    _RequiresUpdate = false;
                }

                return _TransformedGeometry;
            }
        }

        /// <summary>
        ///   Gets the size of the icon.
        /// </summary>
        public System.Windows.Size Size => new System.Windows.Size(Width, Height);

        /// <summary>
        ///   Determines if the object is validly configured
        /// </summary>
        /// <value><c>true</c> if this instance is valid; otherwise, <c>false</c>.</value>
        public bool IsValid => Key != null && Data != null && Width > 0 && Height > 0;
    }
}
