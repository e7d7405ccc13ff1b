using System;
using System.Collections.Generic;
using System.Linq;
using devDept.Geometry;
using devDept.Eyeshot.Entities;
using System.Windows;
using System.ComponentModel;

namespace devDept.Eyeshot
{
    /// <summary>
    /// OctreeCell.
    /// </summary>
    public class Octant : QuadEntityDataNode
    {
        #region Constructor

        public Octant(Point3D boxMin, Point3D boxMax, Octree root) : base(boxMin, boxMax, root) { }
        public Octant(Point3D boxMin, Point3D boxMax, Octree root, int elementCount) : base(boxMin, boxMax, root, elementCount) { }

        #endregion

        #region Properties

        /// <summary>
        /// The 8 children.
        /// </summary>
        public new Octant[] Children { get { return (Octant[])_children; } }

        public int[] TrianglesIndices { get { return _elements.ToArray(); } }

        #endregion

        /// <summary>
        /// Splits this box at its midpoint into eight equal boxes; children 0 and 6 are the low and
        /// high corners, and the others cover the remaining mixed halves of X, Y and Z.
        /// </summary>
        internal override void CreateChildren()
        {
            _children = new Octant[8];

            var boxMin = (Point3D)localMin;
            var boxMax = (Point3D)localMax;

            Point3D octMin = boxMin;
            Point3D octMax = (boxMin + boxMax) / 2;
            _children[0] = new Octant(octMin, octMax, (Octree)_root);

            octMin = new Point3D(boxMin.X + (boxMax.X - boxMin.X) / 2, boxMin.Y, boxMin.Z);
            octMax = new Point3D(boxMax.X, boxMin.Y + (boxMax.Y - boxMin.Y) / 2, boxMin.Z + (boxMax.Z - boxMin.Z) / 2);
            _children[1] = new Octant(octMin, octMax, (Octree)_root);

            octMin = new Point3D(boxMin.X + (boxMax.X - boxMin.X) / 2, boxMin.Y + (boxMax.Y - boxMin.Y) / 2, boxMin.Z);
            octMax = new Point3D(boxMax.X, boxMax.Y, boxMin.Z + (boxMax.Z - boxMin.Z) / 2);
            _children[2] = new Octant(octMin, octMax, (Octree)_root);

            octMin = new Point3D(boxMin.X, boxMin.Y + (boxMax.Y - boxMin.Y) / 2, boxMin.Z);
            octMax = new Point3D(boxMin.X + (boxMax.X - boxMin.X) / 2, boxMax.Y, boxMin.Z + (boxMax.Z - boxMin.Z) / 2);
            _children[3] = new Octant(octMin, octMax, (Octree)_root);

            octMin = new Point3D(boxMin.X, boxMin.Y, boxMin.Z + (boxMax.Z - boxMin.Z) / 2);
            octMax = new Point3D(boxMin.X + (boxMax.X - boxMin.X) / 2, boxMin.Y + (boxMax.Y - boxMin.Y) / 2, boxMax.Z);
            _children[4] = new Octant(octMin, octMax, (Octree)_root);

            octMin = new Point3D(boxMin.X + (boxMax.X - boxMin.X) / 2, boxMin.Y, boxMin.Z + (boxMax.Z - boxMin.Z) / 2);
            octMax = new Point3D(boxMax.X, boxMin.Y + (boxMax.Y - boxMin.Y) / 2, boxMax.Z);
            _children[5] = new Octant(octMin, octMax, (Octree)_root);

            octMin = (boxMin + boxMax) / 2;
            octMax = boxMax;
            _children[6] = new Octant(octMin, octMax, (Octree)_root);

            octMin = new Point3D(boxMin.X, boxMin.Y + (boxMax.Y - boxMin.Y) / 2, boxMin.Z + (boxMax.Z - boxMin.Z) / 2);
            octMax = new Point3D(boxMin.X + (boxMax.X - boxMin.X) / 2, boxMax.Y, boxMax.Z);
            _children[7] = new Octant(octMin, octMax, (Octree)_root);
        }

        /// <summary>
        /// A triangle belongs to an octant only when all three vertices lie inside it, so triangles
        /// that straddle a split stay with an ancestor.
        /// </summary>
        internal override bool IsTriangleInside(int index)
        {
            IndexTriangle[] tris = ((Mesh)_root.Owner).Triangles;
            return IsPointInside(_root.Owner.Vertices[tris[index].V1]) && IsPointInside(_root.Owner.Vertices[tris[index].V2]) && IsPointInside(_root.Owner.Vertices[tris[index].V3]);
        }

        /// <summary>
        /// Check if the specified point is inside the box limits.
        /// </summary>
        /// <param name="point">point to search.</param>
        /// <returns>True if point is inside.</returns>
        public bool IsPointInside(Point3D point)
        {
            // Bounds are inclusive, so a vertex on a shared face counts as inside both neighbours;
            // the first matching child wins.
            return point.X >= localMin.X && point.X <= localMax.X &&
                point.Y >= localMin.Y && point.Y <= localMax.Y &&
                point.Z >= ((Point3D)localMin).Z && point.Z <= ((Point3D)localMax).Z;
        }
    }

    /// <summary>
    /// Octree.
    /// </summary>
    public class Octree : QuadTree
    {
        #region Constructor

        private readonly bool[] _assigned;
        private int _processedNodes;

        public Octree(Mesh mesh) : base(mesh)
        {
            _elementCount = mesh.Triangles.Length;
            // The default leaf capacity is about one percent of the triangles, plus one so it is
            // never zero; for example, 2500 triangles gives 26.
            _maxElementsPerNode = 1 + _elementCount / 100;
            _root = new Octant(mesh.BoxMin, mesh.BoxMax, this);
            // One flag per triangle marks whether it already sits in some cell, which keeps each
            // triangle in a single cell.
            _assigned = new bool[_elementCount];
            _elementsToAnalyze = new HashSet<int>();
            for (int i = 0; i < mesh.Triangles.Length; i++)
                _elementsToAnalyze.Add(i);
        }

        protected internal Octree() : base() { }

        protected internal Octree(Octree other) : base(other)
        {
            if (other == null)
                return;
            // The flag array is shared with the source rather than copied.
            _assigned = other._assigned;
        }

        /// <summary>
        /// Constructor for an Octree.
        /// </summary>
        /// <param name="mesh">The mesh to subdivide.</param>
        /// <param name="limit">Max number of triangles to allow for each octree element</param>
        public Octree(Mesh mesh, int limit) : this(mesh)
        {
            // This overrides the one-percent default set by the chained constructor.
            _maxElementsPerNode = limit;
        }

        #endregion

        #region Properties

        public new Octant Root { get { return (Octant)_root; } }

        #endregion

        #region Methods

        /// <summary>
        /// Subdivision has to run before index removal, and any triangle that no child fully
        /// contains ends up in the root so that every triangle stays reachable.
        /// </summary>
        protected internal override void DoWork(BackgroundWorker worker, DoWorkEventArgs doWorkEventArgs)
        {
            int seed = 0;
            SpatialSubdivision(_root, _elementsToAnalyze, _maxElementsPerNode, ref seed, worker);

            // Mapping indexes to processed 
            RemoveChildrenIndices((Octant)_root, worker);
            // Populating root cell
            for (int i = 0; i < _assigned.Length; i++)
                if (!_assigned[i])
                {
                    _root._elements.Add(i);
                    _assigned[i] = true;
                }
        }

        /// <summary>
        /// Searches the Octree for the Mesh triangles hit by the specified segment, sorted by distance.
        /// </summary>
        /// <param name="seg">The segment.</param>
        /// <param name="transf">The mesh transformation, or null.</param>
        /// <param name="triList">The list that receives the hit triangles.</param>
        public void FindClosestTriangle(Segment3D seg, Transformation transf, SortedList<double, devDept.Eyeshot.Entities.HitTriangle> triList)
        {
            // clone the original segment because in the recursive method they are clipped and transformed several times.
            // using clones avoid accumulation of errors on successive clip and transformations.
            Segment3D segt = seg;
            // The segment is moved into mesh space with the inverse transform, which leaves the
            // mesh vertices untransformed; hit points are moved back to world space later.
            if (transf != null && !transf.IsIdentity())
            {
                Transformation temp = (Transformation)transf.Clone();
                temp.Invert();

                Point3D p0 = (Point3D)seg.P0.Clone();
                p0.TransformBy(temp);
                Point3D p1 = (Point3D)seg.P1.Clone();
                p1.TransformBy(temp);
                segt = new Geometry.Segment3D(p0, p1);
            }

            SearchNode((Octant)_root, segt, transf, triList, null, null);
        }

        /// <summary>
        /// Searches the Octant and its children for the Mesh triangles hit by the specified segment.
        /// </summary>
        void SearchNode(Octant node, Segment3D segment, Transformation transformation, SortedList<double, devDept.Eyeshot.Entities.HitTriangle> triList, int[] signs, Vector3D invDir)
        {
            // The transformation is the forward mesh-to-world one, used only to report hit points
            // in world coordinates.
            bool transformMeshToWorld = transformation != null && !transformation.IsIdentity();

            // computes the parameters for segment-octree intersection
            if (invDir == null || invDir.IsZero)
            {
                // A zero component yields an infinite inverse, which the slab test accepts; the
                // inverse and signs are computed once at the root and passed down to the children.
                Vector3D dir = new Vector3D(segment.P0, segment.P1);
                invDir = new Vector3D(1 / dir.X, 1 / dir.Y, 1 / dir.Z);
            }

            if (signs == null) 
                signs = new int[3] { invDir.X < 0 ? 1 : 0, invDir.Y < 0 ? 1 : 0, invDir.Z < 0 ? 1 : 0 };

            // checks if the segment intersects the octree element
            node.GetBoudingBox(out var min, out var max);

            // Cells the segment misses are skipped, but their children are still visited below.
            if (segment.IntersectWithInternal(signs, (Point3D)min, (Point3D)max, invDir, 0, double.PositiveInfinity))
            {
                // intersects the segment for each triangle the octree element contains
                foreach (int index in node._elements)
                {
                    IndexTriangle[] tris = ((Mesh)Owner).Triangles;

                    // The distance is measured in mesh space, before the hit point is moved to
                    // world space.
                    if (segment.IntersectWith(Owner.Vertices[tris[index].V1], Owner.Vertices[tris[index].V2], Owner.Vertices[tris[index].V3], out var xPoint))
                    {
                        var dist = Point3D.Distance(xPoint, segment.P0);

                        // SortedList rejects a duplicate key, so a second hit at exactly the same
                        // distance is dropped and the first one is kept.
                        try
                        {
                            if (transformMeshToWorld)
                                xPoint.TransformBy(transformation);

                            triList.Add(dist, new devDept.Eyeshot.Entities.HitTriangle(xPoint, index, 0, -1, -1));
                        }
                        // The nearest intersection is already hitted...
                        catch (ArgumentException) { }
                    }
                }
            }

            if (node.HasChildren)
            {
                // and checks each child if it has one or more triangles in it
                foreach (Octant cell in node.Children)
                    if ((cell._elements != null && cell._elements.Count > 0) || cell.HasChildren)
                        SearchNode(cell, segment, transformation, triList, signs, invDir);
            }
        }
        
        /// <summary>
        /// Returns the indices of triangles contained in the children cells of a specific cell.
        /// </summary>
        /// <param name="parentCell">The parent cell.</param>
        /// <returns>The set of indices.</returns>
        HashSet<int> GetChildrenIndices(Octant parentCell)
        {
            HashSet<int> set = new HashSet<int>();
            if (parentCell.HasChildren)
            {
                foreach (Octant child in parentCell.Children)
                    set.UnionWith(child._elements);
            }
            return set;
        }

        /// <summary>
        /// After subdivision a cell can still list indices that were passed down to its children,
        /// so those are removed to keep each index in exactly one cell.
        /// </summary>
        void RemoveChildrenIndices(Octant node, BackgroundWorker worker)
        {
            // Remove Set of indices stored in children from its parent's list
            HashSet<int> childIndices = GetChildrenIndices(node);
            node._elements.ExceptWith(childIndices);

            _processedNodes++;

            // Update Octree progress added in the last SpatialSubdivision method
            UpdateProgress(_processedNodes, _nodeCount, Serializer.Dey(-395581797), worker, false);

            if (!node.HasChildren)
                return;

            foreach (Octant cell in node.Children)
            {
                RemoveChildrenIndices(cell, worker);
            }
        }

        protected override void SpatialSubdivision(QuadEntityDataNode parent, HashSet<int> indexOfTriangles, int maxTriCount, ref int trCount, BackgroundWorker worker)
        {
            // Each call creates exactly eight children, which gives the total for the later
            // index-removal progress.
            _nodeCount += 8;

            ((Octant)parent).CreateChildren();

            foreach (int i in indexOfTriangles)
            {
                foreach (Octant oc in parent.Children)
                {
                    // Each triangle goes into the first child that fully contains it; the flag
                    // stops it from being placed twice.
                    if (!_assigned[i] && oc.IsTriangleInside(i))
                    {
                        oc._elements.Add(i);
                        _assigned[i] = true;
                        break;
                    }
                }
            }

            for (int i = 0; i < 8; ++i)
            {
                if (parent.Children[i]._elements.Count > maxTriCount && !SameBox((Octant)parent, (Octant)parent.Children[i]))
                {
                    // Flags are cleared so that the recursive split can place these triangles
                    // again, and restored afterwards; triangles that no grandchild contains stay
                    // in this child.
                    foreach (int j in parent.Children[i]._elements)
                        _assigned[j] = false;
                    // This recursion stops once a child's box no longer shrinks, so a cluster of
                    // more than maxTriCount triangles in one tiny spot stays in a single cell.
                    SpatialSubdivision(parent.Children[i], parent.Children[i]._elements, maxTriCount, ref trCount, worker);
                    foreach (int h in parent.Children[i]._elements)
                        _assigned[h] = true;
                }
                else if(parent.Children[i]._elements.Count > 0) //only update when reaching a leaf
                {
                    // Progress counts only triangles that land in leaves, so it may never reach
                    // the total.
                    trCount += parent.Children[i]._elements.Count;
                    UpdateProgress(trCount, _elementCount, Serializer.Dey(-395581828), worker, false);
                }
            }
        }

        private static bool SameBox(Octant a, Octant b)
        {
            a.GetBoudingBox(out var aMin, out var aMax);
            b.GetBoudingBox(out var bMin, out var bMax);
            Point3D p = (Point3D)aMin, q = (Point3D)bMin, r = (Point3D)aMax, s = (Point3D)bMax;
            return p.X == q.X && p.Y == q.Y && p.Z == q.Z && r.X == s.X && r.Y == s.Y && r.Z == s.Z;
        }

        #endregion
    }
}
