// Stand-in for devDept Eyeshot's AutoCAD translators (devDept.Eyeshot.Translators): ReadAutodesk and
// WriteAutodesk read and write a plain ASCII DXF subset whatever the file's extension (.dwg too).
// Written from the project's callers. Subset: tables LAYER and STYLE, BLOCKS, and the entities LINE,
// POINT, CIRCLE, ARC, ELLIPSE, LWPOLYLINE, TEXT, MTEXT, INSERT with ATTRIB, linear DIMENSION, each
// with layer, colour, line type, visibility and XData (group codes 1000 and up). Other records are
// skipped; a binary file is refused.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text;
using devDept.Eyeshot.Entities;
using devDept.Geometry;

namespace devDept.Eyeshot.Translators
{
    public class ReadAutodesk : WorkUnit
    {
        /// <summary>The stand-in reads no hatches.</summary>
        public enum hatchImportType { None }

        private readonly Stream stream;

        public string FileName { get; }
        public Entity[] Entities { get; private set; } = new Entity[0];
        public BlockKeyedCollection Blocks { get; } = new BlockKeyedCollection();
        public LayerKeyedCollection Layers { get; } = new LayerKeyedCollection();
        public TextStyleKeyedCollection TextStyles { get; } = new TextStyleKeyedCollection();

        /// <summary>The stand-in reads every file the same way: the settings and flags the callers
        /// pass are taken and change nothing.</summary>
        public ReadAutodesk(string fileName, object settings = null, bool flag1 = false, bool flag2 = false) { FileName = fileName; }
        public ReadAutodesk(string fileName, object settings, bool flag1, hatchImportType hatches) { FileName = fileName; }
        public ReadAutodesk(Stream stream, object settings = null, bool flag1 = false, bool flag2 = false) { this.stream = stream; }

        public override void DoWork()
        {
            string text;
            // Every source is read as text and parsed as ASCII DXF, so a DWG file or a binary DXF
            // fails at the group-code parse below with InvalidDataException. Eyeshot's
            // ReadAutodesk reads DWG files as well as DXF.
            if (stream != null) using (var r = new StreamReader(stream, Encoding.UTF8, true, 4096, true)) text = r.ReadToEnd();
            else text = File.ReadAllText(FileName);
            var lines = text.Replace("\r\n", "\n").Split('\n');
            var records = new List<Record>();
            for (int i = 0; i + 1 < lines.Length; i += 2)
            {
                if (!int.TryParse(lines[i].Trim(), out int code)) throw new InvalidDataException("Not an ASCII DXF file: " + (FileName ?? "stream"));
                if (code == 0) records.Add(new Record(lines[i + 1].Trim()));
                else if (records.Count > 0) records[records.Count - 1].Pairs.Add(new KeyValuePair<int, string>(code, lines[i + 1].TrimEnd()));
            }

            var top = new List<Entity>();
            string section = null, table = null;
            Block block = null;
            BlockReference lastInsert = null;
            foreach (var r in records)
            {
                switch (r.Type)
                {
                    case "SECTION": section = r.S(2); continue;
                    case "ENDSEC": section = null; continue;
                    case "TABLE": table = r.S(2); continue;
                    case "ENDTAB": table = null; continue;
                    case "BLOCK": block = new Block(r.S(2)) { BasePoint = r.P(10) }; continue;
                    case "ENDBLK": if (block != null) Blocks.TryAdd(block); block = null; continue;
                    case "SEQEND": lastInsert = null; continue;
                }
                if (section == "TABLES" && table == "LAYER" && r.Type == "LAYER")
                {
                    int aci = (int)r.D(62, 7);
                    var layer = new Layer(r.S(2), r.Has(420) ? Color.FromArgb(255, Color.FromArgb((int)r.D(420))) : Aci(Math.Abs(aci)))
                    { Visible = aci >= 0, Locked = ((int)r.D(70) & 4) != 0, LineTypeName = r.S(6) };
                    Layers.TryAdd(layer);
                }
                else if (section == "TABLES" && table == "STYLE" && r.Type == "STYLE")
                {
                    TextStyles.TryAdd(new TextStyle(r.S(2)) { FileName = r.S(3), FontFamilyName = r.S(1000) });
                }
                else if (r.Type == "ATTRIB" && lastInsert != null)
                {
                    var a = new AttributeReference(r.S(1)) { InsertionPoint = r.P(10), Height = r.D(40, 1) };
                    Common(r, a);
                    a.Visible = ((int)r.D(70) & 1) == 0;
                    lastInsert.Attributes[r.S(2) ?? ""] = a;
                }
                else if (section == "BLOCKS" || section == "ENTITIES")
                {
                    var e = ToEntity(r);
                    if (e == null) continue;
                    Common(r, e);
                    lastInsert = e as BlockReference;
                    if (section == "BLOCKS") block?.Entities.Add(e); else top.Add(e);
                }
            }
            Entities = top.ToArray();
        }

        public void FillLayers(Model model) { foreach (var l in Layers) model.Layers.TryAdd(l); }
        public void FillTextStyles(Model model) { foreach (var s in TextStyles) model.TextStyles.TryAdd(s); }

        /// <summary>The stand-in reads no line type table and no hatch patterns: these add nothing.</summary>
        public void FillLineTypes(Model model) { }
        public void FillHatchPatterns(Model model) { }

        private static Entity ToEntity(Record r)
        {
            switch (r.Type)
            {
                case "LINE": return new Line(r.P(10), r.P(11));
                case "POINT": return new devDept.Eyeshot.Entities.Point(r.P(10));
                case "CIRCLE": return new Circle(r.P(10), r.D(40));
                case "ARC":
                    double a0 = Utility.DegToRad(r.D(50)), a1 = Utility.DegToRad(r.D(51));
                    return new Arc(r.P(10), r.D(40), a0, a1 < a0 ? a1 + 2 * Math.PI : a1);
                case "ELLIPSE":
                    var major = new Vector3D(new Point3D(), r.P(11));
                    double rx = major.Length, start = r.D(41), end = r.D(42, 2 * Math.PI);
                    var axisX = major / rx;
                    var plane = new Plane(r.P(10), axisX, Vector3D.Cross(Vector3D.AxisZ, axisX));
                    return start == 0 && Math.Abs(end - 2 * Math.PI) < 1e-9
                        ? new Ellipse(plane, r.P(10), rx, rx * r.D(40, 1))
                        : new EllipticalArc(plane, r.P(10), rx, rx * r.D(40, 1), start, end);
                case "LWPOLYLINE":
                    var xs = r.All(10); var ys = r.All(20); double z = r.D(38);
                    var v = xs.Select((x, i) => new Point3D(x, i < ys.Count ? ys[i] : 0, z)).ToList();
                    if (((int)r.D(70) & 1) != 0 && v.Count > 0 && v[0] != v[v.Count - 1]) v.Add((Point3D)v[0].Clone());
                    return new LinearPath(v.ToArray());
                case "TEXT": return new Text(r.P(10), r.S(1), r.D(40)) { StyleName = r.S(7) ?? "Standard", WidthFactor = r.D(41, 1) };
                case "MTEXT":
                    string s = string.Concat(r.Pairs.Where(p => p.Key == 3).Select(p => p.Value)) + r.S(1);
                    return new MultilineText(new Plane(r.P(10), Vector3D.AxisX, Vector3D.AxisY), s.Replace("\\P", Environment.NewLine), r.D(41), r.D(40), r.D(44, 1) * r.D(40))
                    { StyleName = r.S(7) ?? "Standard" };
                case "INSERT":
                    var p0 = r.P(10);
                    return new BlockReference(p0.X, p0.Y, p0.Z, r.S(2), r.D(41, 1), r.D(42, 1), r.D(43, 1), Utility.DegToRad(r.D(50)));
                case "DIMENSION":
                    int kind = (int)r.D(70) & 7;
                    // Only the two linear kinds are read: rotated (0) and aligned (1), taken from
                    // the low three bits of group 70. Angular, diameter, radius and ordinate
                    // dimensions give null here and are dropped, whereas Eyeshot also imports
                    // those kinds.
                    if (kind > 1) return null;
                    Point3D e1 = r.P(13), e2 = r.P(14);
                    double rot = Utility.DegToRad(r.D(50));
                    var ax = kind == 1 ? new Vector3D(e1, e2) : new Vector3D(Math.Cos(rot), Math.Sin(rot), 0);
                    ax = ax / (ax.Length == 0 ? 1 : ax.Length);
                    return new LinearDim(new Plane(e1, ax, Vector3D.Cross(Vector3D.AxisZ, ax)), e1, e2, r.P(10), r.D(140, 1));
                default: return null;
            }
        }

        private static void Common(Record r, Entity e)
        {
            e.LayerName = r.S(8) ?? "0";
            int aci = (int)r.D(62, 256);
            e.ColorMethod = r.Has(420) || (aci != 256 && aci != 0) ? colorMethodType.byEntity : aci == 0 ? colorMethodType.byBlock : colorMethodType.byLayer;
            if (e.ColorMethod == colorMethodType.byEntity) e.Color = r.Has(420) ? Color.FromArgb(255, Color.FromArgb((int)r.D(420))) : Aci(aci);
            e.LineTypeName = r.S(6);
            e.Visible = r.D(60) == 0;
            var xdata = r.Pairs.Where(p => p.Key >= 1000).Select(p => new KeyValuePair<short, object>((short)p.Key, XValue(p.Key, p.Value))).ToList();
            if (xdata.Count > 0) e.AutodeskProperties = new AutodeskMiscProperties { XData = xdata };
        }

        private static object XValue(int code, string value) =>
            code >= 1010 && code <= 1059 ? double.Parse(value, CultureInfo.InvariantCulture)
            : code >= 1060 && code <= 1070 ? short.Parse(value, CultureInfo.InvariantCulture)
            : code == 1071 ? (object)int.Parse(value, CultureInfo.InvariantCulture) : value;

        /// <summary>AutoCAD colour index: the seven basic colours; any other index reads as grey.</summary>
        private static Color Aci(int index) =>
            index >= 1 && index <= 7 ? new[] { Color.Red, Color.Yellow, Color.Lime, Color.Cyan, Color.Blue, Color.Magenta, Color.Black }[index - 1] : Color.Gray;

        private sealed class Record
        {
            public readonly string Type;
            public readonly List<KeyValuePair<int, string>> Pairs = new List<KeyValuePair<int, string>>();
            public Record(string type) { Type = type; }

            public bool Has(int code) => Pairs.Any(p => p.Key == code);
            public string S(int code) => Pairs.Where(p => p.Key == code).Select(p => p.Value).FirstOrDefault();
            public double D(int code, double fallback = 0)
            {
                var s = S(code);
                return s != null ? double.Parse(s.Trim(), CultureInfo.InvariantCulture) : fallback;
            }
            public List<double> All(int code) => Pairs.Where(p => p.Key == code).Select(p => double.Parse(p.Value.Trim(), CultureInfo.InvariantCulture)).ToList();
            public Point3D P(int code) => new Point3D(D(code), D(code + 10), D(code + 20));
        }
    }

    /// <summary>What WriteAutodesk writes: entities, layers and blocks, from a model or given.
    /// This plain form writes no text styles; with Purge only referenced blocks are written.</summary>
    public class WriteAutodeskParams
    {
        public WriteAutodesk.versionType Version { get; set; } = WriteAutodesk.versionType.AutoCAD2004;
        public bool Purge { get; set; }
        internal IList<Entity> Entities;
        internal LayerKeyedCollection Layers;
        internal BlockKeyedCollection Blocks;
        internal TextStyleKeyedCollection TextStyles;

        public WriteAutodeskParams(Model model) : this(model, model?.Layers, model?.Blocks) { }

        public WriteAutodeskParams(Model model, LayerKeyedCollection layers, BlockKeyedCollection blocks)
        {
            Entities = (IList<Entity>)model?.Entities ?? new List<Entity>();
            Layers = layers ?? new LayerKeyedCollection();
            Blocks = blocks ?? new BlockKeyedCollection();
        }
    }

    /// <summary>Write parameters that also write the model's text styles.</summary>
    public class WriteParamsWithTextStyles : WriteAutodeskParams
    {
        public WriteParamsWithTextStyles(Model model, bool purge) : base(model)
        {
            Purge = purge;
            TextStyles = model.TextStyles;
        }
    }

    public class WriteAutodesk : WorkUnit
    {
        public enum versionType { AutoCAD2004 }

        private readonly WriteAutodeskParams p;
        private StringBuilder sb;

        public string FileName { get; }

        public WriteAutodesk(WriteAutodeskParams parameters, string fileName) { p = parameters; FileName = fileName; }

        public override void DoWork()
        {
            sb = new StringBuilder();
            W(0, "SECTION"); W(2, "HEADER"); W(9, "$ACADVER"); W(1, "AC1018"); W(0, "ENDSEC");
            W(0, "SECTION"); W(2, "TABLES");
            W(0, "TABLE"); W(2, "LAYER");
            foreach (var l in (p.Layers.Contains("0") ? (IEnumerable<Layer>)p.Layers : new[] { new Layer("0") }.Concat(p.Layers)))
            {
                W(0, "LAYER"); W(2, l.Name); W(70, l.Locked ? 4 : 0); W(62, l.Visible ? 7 : -7); W(420, l.Color.ToArgb() & 0xFFFFFF);
                if (l.LineTypeName != null) W(6, l.LineTypeName);
            }
            W(0, "ENDTAB");
            if (p.TextStyles != null)
            {
                W(0, "TABLE"); W(2, "STYLE");
                foreach (var s in p.TextStyles)
                {
                    W(0, "STYLE"); W(2, s.Name); W(70, 0); W(3, s.FileName ?? "");
                    if (s.FontFamilyName != null) { W(1001, "ACAD"); W(1000, s.FontFamilyName); }
                }
                W(0, "ENDTAB");
            }
            W(0, "ENDSEC");

            var blocks = p.Blocks.AsEnumerable();
            if (p.Purge)
            {
                var used = UtilityEx.GetReferencedBlocksNames(p.Entities, p.Blocks.ToDictionary(b => b.Name, StringComparer.OrdinalIgnoreCase));
                blocks = blocks.Where(b => used.Contains(b.Name));
            }
            W(0, "SECTION"); W(2, "BLOCKS");
            foreach (var b in blocks)
            {
                W(0, "BLOCK"); W(8, "0"); W(2, b.Name); W(70, 0); Pt(10, b.BasePoint); W(3, b.Name);
                foreach (var e in b.Entities) WriteEntity(e);
                W(0, "ENDBLK"); W(8, "0");
            }
            W(0, "ENDSEC");
            W(0, "SECTION"); W(2, "ENTITIES");
            foreach (var e in p.Entities) WriteEntity(e);
            W(0, "ENDSEC"); W(0, "EOF");
            // The text is ASCII DXF whatever the extension of FileName, so a .dwg name gets DXF
            // content. Eyeshot's WriteAutodesk writes a real DWG file for a .dwg name.
            File.WriteAllText(FileName, sb.ToString());
        }

        private void W(int code, object value) =>
            sb.Append(code).Append("\r\n").Append(Convert.ToString(value is double d ? d.ToString("R", CultureInfo.InvariantCulture) : value, CultureInfo.InvariantCulture)).Append("\r\n");

        private void Pt(int code, Point3D pt) { W(code, pt.X); W(code + 10, pt.Y); W(code + 20, pt.Z); }

        private void Head(string type, Entity e)
        {
            W(0, type); W(8, e.LayerName ?? "0");
            W(62, e.ColorMethod == colorMethodType.byLayer ? 256 : e.ColorMethod == colorMethodType.byEntity ? 7 : 0);
            if (e.ColorMethod == colorMethodType.byEntity) W(420, e.Color.ToArgb() & 0xFFFFFF);
            if (e.LineTypeName != null) W(6, e.LineTypeName);
            if (!e.Visible) W(60, 1);
        }

        private void WriteEntity(Entity e)
        {
            switch (e)
            {
                case MultilineText m:
                    Head("MTEXT", m); Pt(10, m.InsertionPoint); W(40, m.Height); W(41, m.Width);
                    W(44, m.Height == 0 ? 1 : m.LineSpacing / m.Height); W(7, m.StyleName);
                    W(1, string.Join("\\P", m.Lines)); break;
                case LinearDim d:
                    Head("DIMENSION", d); W(70, 0); Pt(10, d.DimLinePosition); Pt(11, d.InsertionPoint); Pt(13, d.ExtLine1); Pt(14, d.ExtLine2);
                    W(50, Utility.RadToDeg(Math.Atan2(d.Plane.AxisX.Y, d.Plane.AxisX.X))); W(140, d.Height); break;
                // Every dimension other than LinearDim is left out of the file, unlike Eyeshot,
                // which also writes angular, radial and ordinate dimensions.
                case Dimension _: return;
                case Text t:
                    Head("TEXT", t); Pt(10, t.InsertionPoint); W(40, t.Height); W(1, t is devDept.Eyeshot.Entities.Attribute at ? at.Value : t.TextString);
                    W(7, t.StyleName); W(41, t.WidthFactor); break;
                case Line l: Head("LINE", l); Pt(10, l.StartPoint); Pt(11, l.EndPoint); break;
                case devDept.Eyeshot.Entities.Point pt: Head("POINT", pt); Pt(10, pt.Position); break;
                case Arc a:
                    Head("ARC", a); Pt(10, a.Center); W(40, a.Radius); W(50, Utility.RadToDeg(a.Domain.Low)); W(51, Utility.RadToDeg(a.Domain.High)); break;
                case Circle c: Head("CIRCLE", c); Pt(10, c.Center); W(40, c.Radius); break;
                case Ellipse el:
                    Head("ELLIPSE", el); Pt(10, el.Center);
                    W(11, el.Plane.AxisX.X * el.RadiusX); W(21, el.Plane.AxisX.Y * el.RadiusX); W(31, el.Plane.AxisX.Z * el.RadiusX);
                    W(40, el.RadiusX == 0 ? 1 : el.RadiusY / el.RadiusX);
                    W(41, el is EllipticalArc ea ? ea.Domain.Low : 0); W(42, el is EllipticalArc eb ? eb.Domain.High : 2 * Math.PI); break;
                case LinearPath lp:
                    var v = lp.IsClosed ? lp.Vertices.Take(lp.Vertices.Length - 1).ToArray() : lp.Vertices;
                    Head("LWPOLYLINE", lp); W(90, v.Length); W(70, lp.IsClosed ? 1 : 0); W(38, v.Length > 0 ? v[0].Z : 0);
                    foreach (var x in v) { W(10, x.X); W(20, x.Y); }
                    break;
                case CompositeCurve cc: foreach (var c in cc.CurveList) WriteEntity(c); return;
                case BlockReference br:
                    Head("INSERT", br); if (br.Attributes.Count > 0) W(66, 1);
                    W(2, br.BlockName); Pt(10, br.InsertionPoint); W(41, br.ScaleX); W(42, br.ScaleY); W(43, br.ScaleZ); W(50, Utility.RadToDeg(br.Rotation));
                    XData(br);
                    if (br.Attributes.Count == 0) return;
                    foreach (var kv in br.Attributes)
                    {
                        Head("ATTRIB", kv.Value); Pt(10, kv.Value.InsertionPoint); W(40, kv.Value.Height); W(1, kv.Value.Value); W(2, kv.Key); W(70, kv.Value.Visible ? 0 : 1);
                    }
                    W(0, "SEQEND"); W(8, br.LayerName ?? "0");
                    return;
                default: return;
            }
            XData(e);
        }

        private void XData(Entity e)
        {
            if (e.AutodeskProperties?.XData == null) return;
            foreach (var kv in e.AutodeskProperties.XData) W(kv.Key, kv.Value);
        }
    }
}
