// Stand-in for AutoCAD's entities: plain in-memory objects, not the real product.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public class Entity : DBObject
    {
        public string Layer { get; set; } = "0";
        public bool Highlighted { get; private set; }
        public void Highlight() { Highlighted = true; }
        public void Unhighlight() { Highlighted = false; }

        public virtual Extents3d GeometricExtents => throw new Runtime.Exception("eInvalidExtents");

        internal static Extents3d ExtentsOf(IEnumerable<Point3d> points)
        {
            var list = points.ToList();
            if (list.Count == 0) throw new Runtime.Exception("eInvalidExtents");
            return new Extents3d(new Point3d(list.Min(p => p.X), list.Min(p => p.Y), list.Min(p => p.Z)),
                                 new Point3d(list.Max(p => p.X), list.Max(p => p.Y), list.Max(p => p.Z)));
        }
    }

    public enum AttachmentPoint { TopLeft = 1, MiddleCenter = 5 }

    public class MText : Entity
    {
        public string Contents { get; set; }
        public Point3d Location { get; set; }
        public AttachmentPoint Attachment { get; set; }
        /// <summary>
        /// The extents here are a zero-size box at Location; AutoCAD's cover the whole width and
        /// height of the text.
        /// </summary>
        public override Extents3d GeometricExtents => new Extents3d(Location, Location);
    }

    /// <summary>A lightweight polyline: plan vertices.</summary>
    public class Polyline : Entity
    {
        private readonly List<Point2d> vertices = new List<Point2d>();
        public int NumberOfVertices => vertices.Count;
        public bool Closed { get; set; }
        public Point2d GetPoint2dAt(int index) => vertices[index];
        /// <summary>
        /// The bulge and both widths are dropped here; AutoCAD's polyline keeps them for each
        /// vertex.
        /// </summary>
        public void AddVertexAt(int index, Point2d point, double bulge, double startWidth, double endWidth) => vertices.Insert(index, point);
        public override Extents3d GeometricExtents => ExtentsOf(vertices.Select(v => new Point3d(v.X, v.Y, 0)));
    }

    public class Vertex2d : Entity
    {
        public Vertex2d(Point3d position, double bulge, double startWidth, double endWidth, double tangent) { Position = position; }
        public Point3d Position { get; set; }
    }

    public class PolylineVertex3d : Entity
    {
        public PolylineVertex3d(Point3d position) { Position = position; }
        public Point3d Position { get; set; }
    }

    /// <summary>Vertices are objects of their own, which join the drawing with the polyline.</summary>
    public abstract class VertexPolyline<TVertex> : Entity, IEnumerable, IVertexOwner where TVertex : Entity
    {
        protected readonly List<TVertex> Vertices = new List<TVertex>();
        IEnumerable<DBObject> IVertexOwner.VertexObjects => Vertices;
        public bool Closed { get; set; }
        public IEnumerator GetEnumerator() => Vertices.Select(v => v.ObjectId).ToList().GetEnumerator();
        public ObjectId AppendVertex(TVertex vertex)
        {
            Vertices.Add(vertex);
            if (!ObjectId.IsNull) Database.Add(vertex);
            return vertex.ObjectId;
        }
    }

    public class Polyline2d : VertexPolyline<Vertex2d>
    {
        public override Extents3d GeometricExtents => ExtentsOf(Vertices.Select(v => v.Position));
    }

    public enum Poly3dType { SimplePoly = 0, QuadSplinePoly = 1, CubicSplinePoly = 2 }

    public class Polyline3d : VertexPolyline<PolylineVertex3d>
    {
        public Polyline3d() { }

        /// <summary>
        /// The type is ignored, so every result is a plain vertex chain; in AutoCAD the spline
        /// types give a spline-fit polyline.
        /// </summary>
        public Polyline3d(Poly3dType type, Point3dCollection vertices, bool closed)
        {
            foreach (Point3d p in vertices) Vertices.Add(new PolylineVertex3d(p));
            Closed = closed;
        }

        /// <summary>The vertex positions, in order.</summary>
        public IList<Point3d> Points => Vertices.Select(v => v.Position).ToList();

        public override Extents3d GeometricExtents => ExtentsOf(Points);

        /// <summary>Joins a polyline that shares an end point with this one, reversing it where
        /// needed; one that touches neither end cannot be joined.</summary>
        public void JoinEntity(Entity other)
        {
            var pts = ((Polyline3d)other).Points;
            var mine = Points;
            if (pts.Count == 0) return;
            if (mine.Count == 0) { Add(pts, false); return; }
            if (mine[mine.Count - 1].IsEqualTo(pts[0])) Add(pts.Skip(1), false);
            else if (mine[mine.Count - 1].IsEqualTo(pts[pts.Count - 1])) Add(pts.Reverse().Skip(1), false);
            else if (mine[0].IsEqualTo(pts[pts.Count - 1])) Add(pts.Reverse().Skip(1), true);
            else if (mine[0].IsEqualTo(pts[0])) Add(pts.Skip(1), true);
            else throw new Runtime.Exception("eNotConnected");
        }

        public void JoinEntities(Entity[] others)
        {
            foreach (var other in others) JoinEntity(other);
        }

        private void Add(IEnumerable<Point3d> points, bool atStart)
        {
            foreach (var p in points)
            {
                var v = new PolylineVertex3d(p);
                if (atStart) Vertices.Insert(0, v); else Vertices.Add(v);
                if (!ObjectId.IsNull) Database.Add(v);
            }
        }
    }
}
