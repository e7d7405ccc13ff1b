// Stand-in for devDept Eyeshot's geometry types (devDept.Geometry): points, vectors, segments,
// planes, transformations and the few utilities the project calls. Written from the project's
// callers; plain maths only.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using devDept.Eyeshot;
using devDept.Eyeshot.Entities;

namespace devDept.Geometry
{
    public class Point3D
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public Point3D() { }
        public Point3D(double x, double y) : this(x, y, 0) { }
        public Point3D(double x, double y, double z) { X = x; Y = y; Z = z; }

        public object Clone() => new Point3D(X, Y, Z);
        public double DistanceTo(Point3D other) => Math.Sqrt((X - other.X) * (X - other.X) + (Y - other.Y) * (Y - other.Y) + (Z - other.Z) * (Z - other.Z));

        public static Point3D operator +(Point3D a, Vector3D v) => new Point3D(a.X + v.X, a.Y + v.Y, a.Z + v.Z);
        public static Point3D operator +(Point3D a, Size3D s) => new Point3D(a.X + s.X, a.Y + s.Y, a.Z + s.Z);
        public static Vector3D operator -(Point3D a, Point3D b) => new Vector3D(a.X - b.X, a.Y - b.Y, a.Z - b.Z);
        public static Point3D operator *(Point3D a, double d) => new Point3D(a.X * d, a.Y * d, a.Z * d);
        public static Point3D operator /(Point3D a, double d) => new Point3D(a.X / d, a.Y / d, a.Z / d);
        public static bool operator ==(Point3D a, Point3D b) => ReferenceEquals(a, b) || (!(a is null) && a.Equals(b));
        public static bool operator !=(Point3D a, Point3D b) => !(a == b);

        public override bool Equals(object obj) => obj is Point3D p && p.X == X && p.Y == Y && p.Z == Z;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 397) ^ (Z.GetHashCode() * 7919);
        public override string ToString() => string.Format(CultureInfo.InvariantCulture, "{0}, {1}, {2}", X, Y, Z);
    }

    public class Point2D
    {
        public static readonly Point2D MinValue = new Point2D(double.MinValue, double.MinValue);
        public static readonly Point2D MaxValue = new Point2D(double.MaxValue, double.MaxValue);

        public double X { get; }
        public double Y { get; }
        public Point2D(double x, double y) { X = x; Y = y; }
    }

    public class Vector3D
    {
        public static Vector3D AxisX => new Vector3D(1, 0, 0);
        public static Vector3D AxisY => new Vector3D(0, 1, 0);
        public static Vector3D AxisZ => new Vector3D(0, 0, 1);

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public Vector3D(double x, double y, double z) { X = x; Y = y; Z = z; }
        /// <summary>The vector from p0 to p1.</summary>
        public Vector3D(Point3D p0, Point3D p1) : this(p1.X - p0.X, p1.Y - p0.Y, p1.Z - p0.Z) { }

        public static Vector3D Cross(Vector3D a, Vector3D b) => new Vector3D(a.Y * b.Z - a.Z * b.Y, a.Z * b.X - a.X * b.Z, a.X * b.Y - a.Y * b.X);
        public static Vector3D operator /(Vector3D v, double d) => new Vector3D(v.X / d, v.Y / d, v.Z / d);
        public static bool operator ==(Vector3D a, Vector3D b) => ReferenceEquals(a, b) || (!(a is null) && a.Equals(b));
        public static bool operator !=(Vector3D a, Vector3D b) => !(a == b);
        public override bool Equals(object obj) => obj is Vector3D v && v.X == X && v.Y == Y && v.Z == Z;
        public override int GetHashCode() => X.GetHashCode() ^ (Y.GetHashCode() * 397) ^ (Z.GetHashCode() * 7919);

        /// <summary>
        /// Length is internal here, so only code in this assembly can read it. Eyeshot's Vector3D
        /// exposes Length publicly.
        /// </summary>
        internal double Length => Math.Sqrt(X * X + Y * Y + Z * Z);
    }

    /// <summary>Extents of a box: max minus min on each axis.</summary>
    public class Size3D
    {
        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }

        public Size3D() { }
        public Size3D(Point3D min, Point3D max) { X = max.X - min.X; Y = max.Y - min.Y; Z = max.Z - min.Z; }

        public static Size3D operator /(Size3D s, double d) => new Size3D { X = s.X / d, Y = s.Y / d, Z = s.Z / d };
    }

    public class Segment2D
    {
        public Point2D P0 { get; }
        public Point2D P1 { get; }

        public Segment2D(Point2D p0, Point2D p1) { P0 = p0; P1 = p1; }
        public Segment2D(double x0, double y0, double x1, double y1) : this(new Point2D(x0, y0), new Point2D(x1, y1)) { }

        public double Length() => Math.Sqrt((P1.X - P0.X) * (P1.X - P0.X) + (P1.Y - P0.Y) * (P1.Y - P0.Y));
    }

    /// <summary>A plane given by its origin and two in-plane axes; AxisZ is their cross product.</summary>
    public class Plane
    {
        public static Plane XY => new Plane(new Point3D(), Vector3D.AxisX, Vector3D.AxisY);

        public Point3D Origin { get; set; }
        public Vector3D AxisX { get; set; }
        public Vector3D AxisY { get; set; }
        public Vector3D AxisZ => Vector3D.Cross(AxisX, AxisY);

        public Plane(Point3D origin, Vector3D axisX, Vector3D axisY) { Origin = origin; AxisX = axisX; AxisY = axisY; }
    }

    /// <summary>A parameter range; Low/High and Min/Max name the same two values.</summary>
    public class Interval
    {
        public double Low { get; set; }
        public double High { get; set; }
        public double Min => Low;
        public double Max => High;
        public Interval(double low, double high) { Low = low; High = high; }
    }

    public struct PointIndex
    {
        public int Index;
        public PointIndex(int index) { Index = index; }
    }

    /// <summary>An affine transformation (3x4 matrix, rows x, y, z).</summary>
    public class Transformation
    {
        /// <summary>
        /// This is an affine 3x4 matrix kept internal. Eyeshot's Transformation is a public 4x4
        /// matrix, so it has no projective part here and none of its public matrix members.
        /// </summary>
        internal readonly double[,] M = { { 1, 0, 0, 0 }, { 0, 1, 0, 0 }, { 0, 0, 1, 0 } };

        internal static Transformation Translation(double dx, double dy, double dz)
        {
            var t = new Transformation();
            t.M[0, 3] = dx; t.M[1, 3] = dy; t.M[2, 3] = dz;
            return t;
        }

        /// <summary>Scaling, then rotation about Z, then translation to the insertion point.</summary>
        internal static Transformation Insert(Point3D at, double sx, double sy, double sz, double rotation)
        {
            var t = new Transformation();
            double c = Math.Cos(rotation), s = Math.Sin(rotation);
            t.M[0, 0] = c * sx; t.M[0, 1] = -s * sy; t.M[0, 3] = at.X;
            t.M[1, 0] = s * sx; t.M[1, 1] = c * sy; t.M[1, 3] = at.Y;
            t.M[2, 2] = sz; t.M[2, 3] = at.Z;
            return t;
        }

        /// <summary>This transformation applied after <paramref name="first"/>.</summary>
        internal Transformation After(Transformation first)
        {
            var r = new Transformation();
            for (int i = 0; i < 3; i++)
                for (int j = 0; j < 4; j++)
                    r.M[i, j] = M[i, 0] * first.M[0, j] + M[i, 1] * first.M[1, j] + M[i, 2] * first.M[2, j] + (j == 3 ? M[i, 3] : 0);
            return r;
        }

        internal Point3D Apply(Point3D p) => new Point3D(
            M[0, 0] * p.X + M[0, 1] * p.Y + M[0, 2] * p.Z + M[0, 3],
            M[1, 0] * p.X + M[1, 1] * p.Y + M[1, 2] * p.Z + M[1, 3],
            M[2, 0] * p.X + M[2, 1] * p.Y + M[2, 2] * p.Z + M[2, 3]);

        internal Vector3D Apply(Vector3D v) => new Vector3D(
            M[0, 0] * v.X + M[0, 1] * v.Y + M[0, 2] * v.Z,
            M[1, 0] * v.X + M[1, 1] * v.Y + M[1, 2] * v.Z,
            M[2, 0] * v.X + M[2, 1] * v.Y + M[2, 2] * v.Z);

        /// <summary>Length factor along X, used for radii and text heights.</summary>
        internal double ScaleX => Apply(Vector3D.AxisX).Length;
    }

    public static class Utility
    {
        public static double DegToRad(double degrees) => degrees * Math.PI / 180.0;
        public static double RadToDeg(double radians) => radians * 180.0 / Math.PI;

        public static void Swap<T>(ref T a, ref T b) { T t = a; a = b; b = t; }

        /// <summary>Axis-aligned box of the points; an empty list gives two origin points.</summary>
        public static void BoundingBox(IList<Point3D> points, out Point3D min, out Point3D max)
        {
            if (points.Count == 0) { min = new Point3D(); max = new Point3D(); return; }
            min = new Point3D(points.Min(p => p.X), points.Min(p => p.Y), points.Min(p => p.Z));
            max = new Point3D(points.Max(p => p.X), points.Max(p => p.Y), points.Max(p => p.Z));
        }
    }

    public static class UtilityEx
    {
        /// <summary>Box of the entities' boxes (BoxMin/BoxMax, set by Regen); entities without a box are skipped.</summary>
        public static void ComputeMinMax(IList<Entity> entities, out Point3D min, out Point3D max)
        {
            var corners = new List<Point3D>();
            foreach (var e in entities.Where(e => e.BoxMin != null))
            {
                corners.Add(e.BoxMin);
                corners.Add(e.BoxMax);
            }
            Utility.BoundingBox(corners, out min, out max);
        }

        /// <summary>Names of the blocks the entities reference, directly or through the referenced blocks.</summary>
        public static HashSet<string> GetReferencedBlocksNames(IList<Entity> entities, Dictionary<string, Block> blocks)
        {
            var names = new HashSet<string>();
            var pending = new Stack<IList<Entity>>();
            pending.Push(entities);
            while (pending.Count > 0)
                foreach (var br in pending.Pop().OfType<BlockReference>())
                    if (names.Add(br.BlockName) && blocks.TryGetValue(br.BlockName, out var b))
                        pending.Push(b.Entities);
            return names;
        }
    }
}
