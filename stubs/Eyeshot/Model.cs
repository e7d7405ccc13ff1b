// Stand-in for devDept Eyeshot's document side (devDept.Eyeshot, devDept.Graphics): the model with
// its entities, blocks, layers, materials and text styles, the named collections, regen and
// traversal parameters and a hidden-lines view giving the entities' edges. Written from the
// project's callers. No viewports, no rendering; Unlock always refuses.
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using devDept.Eyeshot.Entities;
using devDept.Geometry;
using devDept.Graphics;

namespace devDept.Eyeshot
{
    public enum modifierKeys { None, Ctrl, Alt, Shift, CtrlAlt, CtrlShift, ShiftAlt, CtrlShiftAlt }

    public abstract class WorkUnit
    {
        public abstract void DoWork();
    }

    /// <summary>Entities of a model or block.</summary>
    public class EntityList : List<Entity>
    {
        internal Model Owner;

        public void Add(Entity entity, string layerName)
        {
            entity.LayerName = layerName;
            Add(entity);
        }

        /// <summary>Computes every entity's box; block references use the blocks of the given or owning model.</summary>
        public void Regen(RegenParams data = null)
        {
            var blocks = (data?.Model ?? Owner)?.Blocks;
            foreach (var e in this) e.ComputeBox(blocks);
        }

        /// <summary>Counts entities, vertices (points 1, lines 2, paths and meshes theirs) and mesh
        /// triangles; block contents count once per reference.</summary>
        public void GetStats(BlockKeyedCollection blocks, out int entities, out int vertices, out int triangles)
        {
            entities = vertices = triangles = 0;
            var pending = new Stack<Entity>(this);
            while (pending.Count > 0)
            {
                var e = pending.Pop();
                entities++;
                vertices += e is Entities.Point ? 1 : e is Line ? 2 : e is LinearPath lp ? lp.Vertices.Length : e is Mesh m ? m.Vertices.Length : 0;
                triangles += e is Mesh mesh ? mesh.Triangles.Length / 3 : 0;
                if (e is BlockReference br && blocks?.Find(br.BlockName) is Block b)
                    foreach (var be in b.Entities) pending.Push(be);
            }
        }
    }

    /// <summary>A list whose items are also found by name (case-insensitive); a second item of the same name is refused.</summary>
    public abstract class NamedCollection<T> : Collection<T> where T : class
    {
        internal abstract string KeyOf(T item);

        internal T Find(string name) => this.FirstOrDefault(i => string.Equals(KeyOf(i), name, StringComparison.OrdinalIgnoreCase));

        public T this[string name] => Find(name) ?? throw new KeyNotFoundException(name);

        public bool Contains(string name) => Find(name) != null;

        /// <summary>Adds the item unless one of its name is already there; true when added.</summary>
        internal bool TryAdd(T item)
        {
            if (Contains(KeyOf(item))) return false;
            Add(item);
            return true;
        }

        protected override void InsertItem(int index, T item)
        {
            if (Contains(KeyOf(item))) throw new ArgumentException("An item named " + KeyOf(item) + " already exists.");
            base.InsertItem(index, item);
        }
    }

    public class Block
    {
        public string Name { get; set; }
        public EntityList Entities { get; set; } = new EntityList();
        public Point3D BasePoint { get; set; } = new Point3D();

        public Block(string name) { Name = name; }
        public string GetKey() => Name;
    }

    public class BlockKeyedCollection : NamedCollection<Block>
    {
        public BlockKeyedCollection() { }
        public BlockKeyedCollection(IEnumerable<Block> blocks) { foreach (var b in blocks) Add(b); }
        internal override string KeyOf(Block item) => item.Name;
    }

    public class Layer
    {
        public string Name { get; set; }
        public Color Color { get; set; } = Color.Black;
        public bool Visible { get; set; } = true;
        public bool Locked { get; set; }
        public string LineTypeName { get; set; }

        public Layer(string name) { Name = name; }
        public Layer(string name, Color color) : this(name) { Color = color; }
    }

    public class LayerKeyedCollection : NamedCollection<Layer>
    {
        public void Add(string name) => Add(new Layer(name));
        internal override string KeyOf(Layer item) => item.Name;
    }

    public class TextStyle
    {
        public string Name { get; set; }
        public string FontFamilyName { get; set; }
        public string FileName { get; set; }
        public TextStyle(string name) { Name = name; }
    }

    public class TextStyleKeyedCollection : NamedCollection<TextStyle>
    {
        internal override string KeyOf(TextStyle item) => item.Name;
    }

    public class MaterialKeyedCollection : NamedCollection<Material>
    {
        internal override string KeyOf(Material item) => item.Name;
    }

    public class RegenParams
    {
        public Model Model { get; }
        public RegenParams(double tolerance, Model model = null) { Model = model; }
    }

    public class TraversalParams
    {
        public BlockKeyedCollection Blocks { get; }
        public TraversalParams(BlockKeyedCollection blocks) { Blocks = blocks; }
        public TraversalParams(Transformation transformation, Model model) { Blocks = model?.Blocks; }
    }

    /// <summary>A CAD model: entities (the root block's), blocks, layers, materials and text styles.</summary>
    public class Model
    {
        public EntityList Entities { get; }
        public Block RootBlock { get; }
        public BlockKeyedCollection Blocks { get; } = new BlockKeyedCollection();
        public LayerKeyedCollection Layers { get; } = new LayerKeyedCollection();
        public MaterialKeyedCollection Materials { get; } = new MaterialKeyedCollection();
        public TextStyleKeyedCollection TextStyles { get; } = new TextStyleKeyedCollection();

        public Model()
        {
            Entities = new EntityList { Owner = this };
            RootBlock = new Block("*Model_Space") { Entities = Entities };
        }

        /// <summary>The stand-in never takes a key: it always refuses with a licence exception.</summary>
        public void Unlock(string key) => throw new LicenseException(GetType(), this, "The Eyeshot stand-in takes no licence key.");

        /// <summary>The stand-in has no viewports, window or drawing: these three do nothing.</summary>
        public void InitializeViewports() { }
        public void CreateControl() { }
        public void Invalidate() { }

        /// <summary>Adds this model's layers, text styles, materials, blocks and entities to <paramref name="other"/>,
        /// skipping names it already holds; with <paramref name="cloneEntities"/> entities are copies.</summary>
        public void CopyTo(Model other, bool cloneEntities)
        {
            foreach (var l in Layers) other.Layers.TryAdd(l);
            foreach (var s in TextStyles) other.TextStyles.TryAdd(s);
            foreach (var m in Materials) other.Materials.TryAdd(m);
            Func<IEnumerable<Entity>, IEnumerable<Entity>> copy = list => cloneEntities ? list.Select(e => e.CloneEntity()).ToList() : list;
            foreach (var b in Blocks.Where(b => !other.Blocks.Contains(b.Name)))
            {
                var nb = new Block(b.Name) { BasePoint = b.BasePoint };
                nb.Entities.AddRange(copy(b.Entities));
                other.Blocks.Add(nb);
            }
            other.Entities.AddRange(copy(Entities));
        }
    }

    /// <summary>The model as the older API names it, with its four scene lights.</summary>
    public class ViewportLayout : Model
    {
        public LightSettings Light1 { get; } = new LightSettings();
        public LightSettings Light2 { get; } = new LightSettings();
        public LightSettings Light3 { get; } = new LightSettings();
        public LightSettings Light4 { get; } = new LightSettings();
    }

    /// <summary>
    /// Edges of the entities seen from the top (XY): closed polylines give silhouettes, lines and
    /// open polylines give edges, circles, arcs and ellipses (64 segments each) give wires; block
    /// references are exploded first. Each segment names the entity it comes from.
    /// </summary>
    public class HiddenLinesView : WorkUnit
    {
        public class Segment : Segment2D
        {
            public Entity Entity { get; }
            public Segment(Point3D p0, Point3D p1, Entity entity) : base(p0.X, p0.Y, p1.X, p1.Y) { Entity = entity; }
        }

        private readonly IList<Entity> entities;
        private readonly BlockKeyedCollection blocks;
        private List<Segment2D> silhouettes, edges, wires;

        public HiddenLinesView(IList<Entity> entities, BlockKeyedCollection blocks = null) { this.entities = entities; this.blocks = blocks; }

        public override void DoWork()
        {
            silhouettes = new List<Segment2D>(); edges = new List<Segment2D>(); wires = new List<Segment2D>();
            var flat = entities.SelectMany(e => e is BlockReference br && blocks != null ? br.Explode(blocks, true, false, null) : new[] { e });
            foreach (var e in flat)
            {
                List<Segment2D> target;
                if (e is LinearPath lp) target = lp.IsClosed ? silhouettes : edges;
                else if (e is Line) target = edges;
                else if (e is Circle || e is Ellipse) target = wires;
                else continue;
                var pts = e.Points(null).ToList();
                for (int i = 1; i < pts.Count; i++) target.Add(new Segment(pts[i - 1], pts[i], e));
            }
        }

        /// <summary>Nothing before DoWork.</summary>
        public Segment2D[] GetSilhouettes() => silhouettes?.ToArray();
        public Segment2D[] GetEdges() => edges?.ToArray();
        public Segment2D[] GetWires() => wires?.ToArray();
    }
}

namespace devDept.Eyeshot.Converters
{
    /// <summary>Design-time converter named by ObjectManipulatorPartProperties; plain TypeConverter behaviour.</summary>
    internal sealed class ObjectManipulatorPartPropertiesConverter : TypeConverter { }
}

namespace devDept.Graphics
{
    public enum lightType { Directional }

    public class LightSettings
    {
        public lightType Type { get; set; }
        public bool Stationary { get; set; }
        public bool Active { get; set; }
        public Vector3D Direction { get; set; } = new Vector3D(0, 0, -1);
        public Color Specular { get; set; } = Color.White;
        public Color Color { get; set; } = Color.White;
        public bool YieldShadow { get; set; }
    }

    public class Material
    {
        public string Name { get; set; }
        public Color Diffuse { get; set; } = Color.White;
        public Color Ambient { get; set; } = Color.White;
        public Color Specular { get; set; } = Color.White;
        public Bitmap TextureImage { get; set; }
        public Bitmap AlphaMapImage { get; set; }
        public bool TextureImageOverExposure { get; set; }

        public Material(string name) { Name = name; }
        public Material(string name, Color diffuse) : this(name) { Diffuse = diffuse; }
        public string GetKey() => Name;
    }
}
