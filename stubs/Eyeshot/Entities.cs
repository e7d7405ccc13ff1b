// Stand-in for devDept Eyeshot's entities (devDept.Eyeshot.Entities): the entity kinds the project
// creates, reads or tests for, holding their values and doing plain maths (boxes, translation,
// block explosion). Written from the project's callers; no rendering.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using devDept.Geometry;

namespace devDept.Eyeshot.Entities
{
    public enum colorMethodType { byLayer, byEntity, byBlock, byParent }
    public enum lineWeightMethodType { byLayer, byEntity, byBlock }
    public enum lineTypeMethodType { byLayer, byEntity, byBlock }
    public enum elementPositionType { Top }

    /// <summary>DXF extras of an entity: XData as (group code, value) pairs.</summary>
    public class AutodeskMiscProperties
    {
        public List<KeyValuePair<short, object>> XData { get; set; }
    }

    public abstract class Entity
    {
        public string LayerName { get; set; } = "0";
        public int GroupIndex { get; set; } = -1;
        public colorMethodType ColorMethod { get; set; } = colorMethodType.byLayer;
        public Color Color { get; set; } = Color.Black;
        public lineWeightMethodType LineWeightMethod { get; set; } = lineWeightMethodType.byLayer;
        public float LineWeight { get; set; }
        public lineTypeMethodType LineTypeMethod { get; set; } = lineTypeMethodType.byLayer;
        public string LineTypeName { get; set; }
        public float LineTypeScale { get; set; } = 1;
        public string MaterialName { get; set; }
        public bool Visible { get; set; } = true;
        public AutodeskMiscProperties AutodeskProperties { get; set; }

        /// <summary>Box corners; Nothing until Regen or UpdateBoundingBox, and again after a move.</summary>
        public Point3D BoxMin { get; private set; }
        public Point3D BoxMax { get; private set; }
        public Size3D BoxSize => BoxMin == null ? new Size3D() : new Size3D(BoxMin, BoxMax);

        /// <summary>
        /// In this stub Regen only recomputes the bounding box; in Eyeshot it also builds the
        /// entity's display data.
        /// </summary>
        public void Regen(RegenParams data) => ComputeBox(data?.Model?.Blocks);
        public void UpdateBoundingBox(TraversalParams data) => ComputeBox(data?.Blocks);

        public void Translate(double dx, double dy, double dz = 0) => TransformBy(Transformation.Translation(dx, dy, dz));

        internal void ComputeBox(BlockKeyedCollection blocks)
        {
            var pts = Points(blocks).ToList();
            if (pts.Count == 0) { BoxMin = BoxMax = null; return; }
            Utility.BoundingBox(pts, out var min, out var max);
            BoxMin = min; BoxMax = max;
        }

        internal void TransformBy(Transformation t) { Transform(t); BoxMin = BoxMax = null; }

        /// <summary>A copy sharing no state a transformation changes (transformations replace points).</summary>
        internal Entity CloneEntity() { var c = (Entity)MemberwiseClone(); c.BoxMin = c.BoxMax = null; return c; }
        public object Clone() => CloneEntity();

        /// <summary>Points that bound the entity (curves sampled).</summary>
        internal abstract IEnumerable<Point3D> Points(BlockKeyedCollection blocks);
        internal abstract void Transform(Transformation t);

        /// <summary>The plane moved by t, its axes kept of unit length.</summary>
        internal static Plane TransformPlane(Plane p, Transformation t)
        {
            Vector3D x = t.Apply(p.AxisX), y = t.Apply(p.AxisY);
            return new Plane(t.Apply(p.Origin), x / x.Length, y / y.Length);
        }
    }

    public class Line : Entity
    {
        public Point3D StartPoint { get; set; }
        public Point3D EndPoint { get; set; }

        public Line(Point3D start, Point3D end) { StartPoint = start; EndPoint = end; }
        public Line(Segment2D segment) : this(new Point3D(segment.P0.X, segment.P0.Y, 0), new Point3D(segment.P1.X, segment.P1.Y, 0)) { }

        public double Length() => StartPoint.DistanceTo(EndPoint);

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => new[] { StartPoint, EndPoint };
        internal override void Transform(Transformation t) { StartPoint = t.Apply(StartPoint); EndPoint = t.Apply(EndPoint); }
    }

    public class Point : Entity
    {
        public Point3D Position { get; set; }
        public Point(Point3D position) { Position = position; }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => new[] { Position };
        internal override void Transform(Transformation t) => Position = t.Apply(Position);
    }

    public abstract class PlanarEntity : Entity
    {
        public Plane Plane { get; set; }
        internal override void Transform(Transformation t) => Plane = TransformPlane(Plane, t);

        /// <summary>Point at angle a on the in-plane ellipse with radii rx, ry around c.</summary>
        internal Point3D At(Point3D c, double rx, double ry, double a)
        {
            double u = rx * Math.Cos(a), v = ry * Math.Sin(a);
            return new Point3D(c.X + u * Plane.AxisX.X + v * Plane.AxisY.X, c.Y + u * Plane.AxisX.Y + v * Plane.AxisY.Y, c.Z + u * Plane.AxisX.Z + v * Plane.AxisY.Z);
        }

        internal IEnumerable<Point3D> Sample(Point3D c, double rx, double ry, double from, double to)
        {
            for (int i = 0; i <= 64; i++) yield return At(c, rx, ry, from + (to - from) * i / 64);
        }
    }

    public class Circle : PlanarEntity
    {
        public Point3D Center { get; set; }
        public double Radius { get; set; }

        public Circle(Point3D center, double radius)
        {
            Center = center; Radius = radius;
            Plane = new Plane(center, Vector3D.AxisX, Vector3D.AxisY);
        }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => Sample(Center, Radius, Radius, 0, 2 * Math.PI);
        internal override void Transform(Transformation t) { base.Transform(t); Center = t.Apply(Center); Radius *= t.ScaleX; }
    }

    /// <summary>A circular arc; Domain holds start and end angle in radians.</summary>
    public class Arc : Circle
    {
        public Interval Domain { get; set; }
        public Arc(Point3D center, double radius, double startAngle, double endAngle) : base(center, radius) { Domain = new Interval(startAngle, endAngle); }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => Sample(Center, Radius, Radius, Domain.Low, Domain.High);
    }

    public class Ellipse : PlanarEntity
    {
        public Point3D Center { get; set; }
        public double RadiusX { get; set; }
        public double RadiusY { get; set; }

        /// <summary>RadiusX lies along the plane's AxisX.</summary>
        public Ellipse(Plane plane, Point3D center, double radiusX, double radiusY) { Plane = plane; Center = center; RadiusX = radiusX; RadiusY = radiusY; }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => Sample(Center, RadiusX, RadiusY, 0, 2 * Math.PI);
        internal override void Transform(Transformation t)
        {
            double sx = t.Apply(Plane.AxisX).Length, sy = t.Apply(Plane.AxisY).Length;
            base.Transform(t);
            Center = t.Apply(Center); RadiusX *= sx; RadiusY *= sy;
        }
    }

    /// <summary>An elliptical arc; Domain holds the start and end parameter in radians.</summary>
    public class EllipticalArc : Ellipse
    {
        public Interval Domain { get; set; }
        public EllipticalArc(Plane plane, Point3D center, double radiusX, double radiusY, double start, double end) : base(plane, center, radiusX, radiusY) { Domain = new Interval(start, end); }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => Sample(Center, RadiusX, RadiusY, Domain.Low, Domain.High);
    }

    /// <summary>Single-line text; its box is estimated as 0.6 × height per character.</summary>
    public class Text : PlanarEntity
    {
        public Point3D InsertionPoint { get; set; }
        public string TextString { get; set; }
        public string StyleName { get; set; } = "Standard";
        public double WidthFactor { get; set; } = 1;
        public double Height { get; set; }

        public Text(Point3D insertionPoint, string textString, double height)
        {
            InsertionPoint = insertionPoint; TextString = textString; Height = height;
            Plane = new Plane(insertionPoint, Vector3D.AxisX, Vector3D.AxisY);
        }

        /// <summary>
        /// In this stub the width is an estimate, 0.6 × height × width factor per character, so 5
        /// characters at height 2 span 6 units. Eyeshot measures text with its font instead.
        /// </summary>
        internal double CharWidth => 0.6 * Height * WidthFactor;

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) =>
            new[] { InsertionPoint, new Point3D(InsertionPoint.X + (TextString ?? "").Length * CharWidth, InsertionPoint.Y + Height, InsertionPoint.Z) };
        internal override void Transform(Transformation t) { Height *= t.ScaleX; base.Transform(t); InsertionPoint = t.Apply(InsertionPoint); }
    }

    /// <summary>Text of several lines hanging below its insertion point (top left corner).</summary>
    public class MultilineText : Text
    {
        public double Width { get; set; }
        public double LineSpacing { get; set; }

        public MultilineText(Plane plane, string textString, double width, double height, double lineSpacing) : base(plane.Origin, textString, height)
        {
            Plane = plane; Width = width; LineSpacing = lineSpacing;
        }

        internal string[] Lines => (TextString ?? "").Replace("\r\n", "\n").Split('\n');

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks)
        {
            var lines = Lines;
            double w = Width > 0 ? Width : lines.Max(l => l.Length) * CharWidth;
            return new[] { InsertionPoint, new Point3D(InsertionPoint.X + w, InsertionPoint.Y - lines.Length * LineSpacing, InsertionPoint.Z) };
        }
        internal override void Transform(Transformation t) { double s = t.ScaleX; base.Transform(t); Width *= s; LineSpacing *= s; }
    }

    /// <summary>Attribute text in a block definition.</summary>
    public class Attribute : Text
    {
        public string Value { get; set; }
        public Attribute(Point3D insertionPoint, string value, double height) : base(insertionPoint, value, height) { Value = value; }
    }

    /// <summary>An attribute value carried by a block reference.</summary>
    public class AttributeReference : Text
    {
        public string Value { get; set; }
        public AttributeReference(string value) : base(new Point3D(), value, 1) { Value = value; }
    }

    /// <summary>Dimension base: InsertionPoint is the text position, DimLinePosition a point on the dimension line.</summary>
    public abstract class Dimension : Text
    {
        public Point3D DimLinePosition { get; set; }
        protected Dimension(Plane plane, Point3D dimLinePosition, double height) : base(plane.Origin, "", height) { Plane = plane; DimLinePosition = dimLinePosition; }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => new[] { InsertionPoint, DimLinePosition };
        internal override void Transform(Transformation t) { base.Transform(t); DimLinePosition = t.Apply(DimLinePosition); }
    }

    /// <summary>Distance between ExtLine1 and ExtLine2 measured along the plane's AxisX.</summary>
    public class LinearDim : Dimension
    {
        public Point3D ExtLine1 { get; set; }
        public Point3D ExtLine2 { get; set; }
        public double ExtLineExt { get; set; }
        public double ExtLineOffset { get; set; }
        public double TextGap { get; set; }
        public double LinearScale { get; set; } = 1;
        public string TextSuffix { get; set; }
        public int Precision { get; set; }
        public elementPositionType TextLocation { get; set; }
        public double ArrowheadSize { get; set; }

        public LinearDim(Plane plane, Point3D extLine1, Point3D extLine2, Point3D dimLinePosition, double textHeight) : base(plane, dimLinePosition, textHeight)
        {
            ExtLine1 = extLine1; ExtLine2 = extLine2;
            var a = OnDimLine(extLine1); var b = OnDimLine(extLine2);
            InsertionPoint = new Point3D((a.X + b.X) / 2, (a.Y + b.Y) / 2, (a.Z + b.Z) / 2);
        }

        /// <summary>Projection of p onto the dimension line (through DimLinePosition along AxisX).</summary>
        internal Point3D OnDimLine(Point3D p)
        {
            var x = Plane.AxisX; double len2 = x.X * x.X + x.Y * x.Y + x.Z * x.Z;
            if (len2 == 0) return DimLinePosition;
            double k = ((p.X - DimLinePosition.X) * x.X + (p.Y - DimLinePosition.Y) * x.Y + (p.Z - DimLinePosition.Z) * x.Z) / len2;
            return new Point3D(DimLinePosition.X + k * x.X, DimLinePosition.Y + k * x.Y, DimLinePosition.Z + k * x.Z);
        }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => base.Points(blocks).Concat(new[] { ExtLine1, ExtLine2, OnDimLine(ExtLine1), OnDimLine(ExtLine2) });
        internal override void Transform(Transformation t) { base.Transform(t); ExtLine1 = t.Apply(ExtLine1); ExtLine2 = t.Apply(ExtLine2); }
    }

    public class AngularDim : Dimension
    {
        public Point3D ExtLine1 { get; set; }
        public Point3D ExtLine2 { get; set; }
        public double StartAngle { get; set; }
        public double EndAngle { get; set; }
        public double Radius { get; set; }
        public AngularDim(Plane plane, Point3D dimLinePosition, double height) : base(plane, dimLinePosition, height) { }
    }

    public class DiametricDim : Dimension
    {
        public double Distance { get; set; }
        public double Radius { get; set; }
        public double CenterMarkSize { get; set; }
        public DiametricDim(Plane plane, Point3D dimLinePosition, double height) : base(plane, dimLinePosition, height) { }
    }

    public class RadialDim : Dimension
    {
        public double Radius { get; set; }
        public double CenterMarkSize { get; set; }
        public RadialDim(Plane plane, Point3D dimLinePosition, double height) : base(plane, dimLinePosition, height) { }
    }

    public class OrdinateDim : Dimension
    {
        public Point3D DefiningPoint { get; set; }
        public Point3D Origin { get; set; }
        public Point3D LeaderEndPoint { get; set; }
        public OrdinateDim(Plane plane, Point3D dimLinePosition, double height) : base(plane, dimLinePosition, height) { }
    }

    /// <summary>A polyline; it is closed when its last vertex equals its first.</summary>
    public class LinearPath : Entity
    {
        public Point3D[] Vertices { get; set; }
        public bool IsClosed => Vertices.Length > 2 && Vertices[0] == Vertices[Vertices.Length - 1];

        public LinearPath(params Point3D[] vertices) { Vertices = vertices; }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => Vertices;
        internal override void Transform(Transformation t) => Vertices = Vertices.Select(t.Apply).ToArray();
    }

    public class CompositeCurve : Entity
    {
        public List<Entity> CurveList { get; set; }
        public CompositeCurve(params Entity[] curves) { CurveList = curves.ToList(); }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => CurveList.SelectMany(c => c.Points(blocks));
        internal override void Transform(Transformation t) => CurveList = CurveList.Select(c => { var k = c.CloneEntity(); k.TransformBy(t); return k; }).ToList();
    }

    /// <summary>A spline by degree, control points and knots; its box is that of the control points.</summary>
    public class Curve : Entity
    {
        public int Degree { get; set; }
        public Point3D[] ControlPoints { get; set; }
        public double[] KnotVector { get; set; }

        public Curve(int degree, Point3D[] controlPoints, double[] knotVector) { Degree = degree; ControlPoints = controlPoints; KnotVector = knotVector; }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => ControlPoints;
        internal override void Transform(Transformation t) => ControlPoints = ControlPoints.Select(t.Apply).ToArray();
    }

    /// <summary>A triangle mesh: vertices and triangles as vertex index triples.</summary>
    public class Mesh : Entity
    {
        public Point3D[] Vertices { get; set; }
        public int[] Triangles { get; set; }

        public Mesh(Point3D[] vertices, int[] triangles) { Vertices = vertices; Triangles = triangles; }

        /// <summary>Appends the other mesh's vertices and triangles to this one.</summary>
        public void MergeWith(Mesh other)
        {
            Triangles = Triangles.Concat(other.Triangles.Select(i => i + Vertices.Length)).ToArray();
            Vertices = Vertices.Concat(other.Vertices).ToArray();
        }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => Vertices;
        internal override void Transform(Transformation t) => Vertices = Vertices.Select(t.Apply).ToArray();
    }

    /// <summary>A hatch; the stand-in keeps no boundary or pattern for it.</summary>
    public class Hatch : Entity
    {
        /// <summary>
        /// With no points, the box stays null after Regen, and transformations leave the hatch
        /// unchanged in this stub. Eyeshot's Hatch keeps its boundary loops and moves them with the
        /// entity.
        /// </summary>
        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks) => Enumerable.Empty<Point3D>();
        internal override void Transform(Transformation t) { }
    }

    /// <summary>An insert of a named block: scaled, rotated about Z (radians) and moved to its insertion point.</summary>
    public class BlockReference : Entity
    {
        public string BlockName { get; set; }
        public Dictionary<string, AttributeReference> Attributes { get; private set; } = new Dictionary<string, AttributeReference>();
        internal Point3D InsertionPoint;
        internal double ScaleX, ScaleY, ScaleZ, Rotation;

        public BlockReference(double x, double y, double z, string blockName, double scaleX, double scaleY, double scaleZ, double rotation)
        {
            InsertionPoint = new Point3D(x, y, z); BlockName = blockName;
            ScaleX = scaleX; ScaleY = scaleY; ScaleZ = scaleZ; Rotation = rotation;
        }

        public BlockReference(double x, double y, double z, string blockName, double rotation) : this(x, y, z, blockName, 1, 1, 1, rotation) { }

        /// <summary>The block's base point maps to the insertion point.</summary>
        internal Transformation Placement(Block block) =>
            Transformation.Insert(InsertionPoint, ScaleX, ScaleY, ScaleZ, Rotation).After(Transformation.Translation(-block.BasePoint.X, -block.BasePoint.Y, -block.BasePoint.Z));

        /// <summary>
        /// Copies of the block's entities placed as this reference places them. Nested references are
        /// exploded too when <paramref name="nested"/> is set; visible attribute values become Text
        /// when <paramref name="attributesToText"/> is set; <paramref name="transformation"/>, when
        /// given, is applied last. Entities on layer "0" take this reference's layer, and byBlock or
        /// byParent colours take its colour.
        /// </summary>
        public Entity[] Explode(BlockKeyedCollection blocks, bool nested, bool attributesToText, Transformation transformation)
        {
            var result = new List<Entity>();
            var block = blocks[BlockName];
            var place = Placement(block);
            if (transformation != null) place = transformation.After(place);
            foreach (var e in block.Entities)
            {
                var c = e.CloneEntity();
                if (c.LayerName == "0") c.LayerName = LayerName;
                if (c.ColorMethod == colorMethodType.byBlock || c.ColorMethod == colorMethodType.byParent) { c.ColorMethod = ColorMethod; c.Color = Color; }
                if (nested && c is BlockReference br)
                {
                    result.AddRange(br.Explode(blocks, true, attributesToText, place));
                    continue;
                }
                c.TransformBy(place);
                result.Add(c);
            }
            if (attributesToText)
                foreach (var a in Attributes.Values.Where(a => a.Visible))
                    result.Add(new Text(a.InsertionPoint, a.Value, a.Height) { LayerName = LayerName });
            return result.ToArray();
        }

        internal override IEnumerable<Point3D> Points(BlockKeyedCollection blocks)
        {
            var block = blocks?.Find(BlockName);
            if (block == null) return new[] { InsertionPoint };
            var place = Placement(block);
            return block.Entities.SelectMany(e => e.Points(blocks)).Select(place.Apply).ToList();
        }

        /// <summary>Moves the insertion point; scales multiply by the transformation's X scale and the
        /// rotation adds the turn of its X axis (exact for moves, uniform scales and turns about Z).</summary>
        internal override void Transform(Transformation t)
        {
            // This stub keeps only an insertion point, three scales and a Z rotation, so shears,
            // non-uniform scales and tilts of t are lost. Eyeshot's BlockReference stores its
            // placement as a full transformation.
            var x = t.Apply(Vector3D.AxisX); double s = x.Length;
            InsertionPoint = t.Apply(InsertionPoint);
            ScaleX *= s; ScaleY *= s; ScaleZ *= s;
            Rotation += Math.Atan2(x.Y, x.X);
            Attributes = Attributes.ToDictionary(kv => kv.Key, kv => { var a = (AttributeReference)kv.Value.CloneEntity(); a.TransformBy(t); return a; });
        }
    }
}
