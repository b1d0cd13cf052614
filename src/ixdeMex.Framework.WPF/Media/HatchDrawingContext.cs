/*
 * Collects line and rectangle geometries into one GeometryGroup with a fixed width and height, so
 * pattern drawing code can read them back through Geometry. Points are drawn as one-unit diagonal
 * lines, and line ends are pushed one unit further so the end coordinate is covered. A single
 * Transform, set directly or through Rotate, applies to the whole group.
 */
using System.Windows;
using System.Windows.Media;

namespace ixdeMex.Framework.WPF.Media
{
    internal class HatchDrawingContext
    {
        /// <summary>
        /// Every Add method appends to this group; it is exposed by reference, so callers can also
        /// change its children.
        /// </summary>
        private readonly GeometryGroup _Geometry;

        private HatchTypes _Type;
        private int _Width, _Height;
        private Rect _Rect;

        private bool _InvertColors;
        private bool _Aliased;

        /// <summary>
        /// Width, height and the derived Rect are fixed here; Aliased starts true and InvertColors
        /// false.
        /// </summary>
        public HatchDrawingContext(HatchTypes type, int width, int height)
        {
            _Geometry = new GeometryGroup();
            Aliased = true;

            _Type = type;
            _Width = width;
            _Height = height;
            _Rect = new Rect(0, 0, width, height);
        }

        public GeometryGroup Geometry
        {
            get
            {
                return _Geometry;
            }
        }

        public HatchTypes Type
        {
            get
            {
                return _Type;
            }
        }

        public int Width
        {
            get
            {
                return _Width;
            }
        }

        public int Height
        {
            get
            {
                return _Height;
            }
        }

        public Rect Rect
        {
            get
            {
                return _Rect;
            }
        }

        public bool InvertColors
        {
            get
            {
                return _InvertColors;
            }

            set
            {
                _InvertColors = value;
            }
        }

        public bool Aliased
        {
            get
            {
                return _Aliased;
            }

            set
            {
                _Aliased = value;
            }
        }

        public Transform Transform
        {
            get
            {
                return _Geometry.Transform;
            }

            set
            {
                _Geometry.Transform = value;
            }
        }

        /// <summary>
        /// The point (x1,y1) becomes a line to (x1+1,y1+1); checked makes the additions throw
        /// OverflowException at int.MaxValue instead of wrapping.
        /// </summary>
        public void AddPoint(int x1, int y1)
        {
            var LineGeometry = new LineGeometry(new Point(x1, y1), checked(new Point(x1 + 1, y1 + 1)));

            _Geometry.Children.Add(LineGeometry);
        }

        public void AddPoints(params Point[] points)
        {
            foreach (var Point in points)
            {
                var LineGeometry = new LineGeometry(Point, new Point(Point.X + 1, Point.Y + 1));

                _Geometry.Children.Add(LineGeometry);
            }
        }

        /// <summary>
        /// Extends the end by one unit on each axis where the two ends differ, so the end
        /// coordinate is included. Example: (0,0)-(3,0) becomes (0,0)-(4,0), while (2,2)-(2,2)
        /// stays a zero-length line.
        /// </summary>
        public void AddLine(int x1, int y1, int x2, int y2)
        {
            if (x1 != x2)
            {
                x2 = checked(x2 + 1);
            }

            if (y1 != y2)
            {
                y2 = checked(y2 + 1);
            }

            var LineGeometry = new LineGeometry(new Point(x1, y1), new Point(x2, y2));

            _Geometry.Children.Add(LineGeometry);
        }

        public void AddRectangle(int x, int y, int width, int height)
        {
            var RectGeometry = new RectangleGeometry(new Rect(x, y, width, height));

            _Geometry.Children.Add(RectGeometry);
        }

        public void AddRectangles(params Rect[] rects)
        {
            foreach (var Rect in rects)
            {
                var RectGeometry = new RectangleGeometry(Rect);

                _Geometry.Children.Add(RectGeometry);
            }
        }

        /// <summary>
        /// Replaces any transform set before instead of combining with it.
        /// </summary>
        public void Rotate(double angle, double centerX, double centerY)
        {
            Transform = new RotateTransform(angle, centerX, centerY);
        }
    }
}
