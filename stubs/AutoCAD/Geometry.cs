// Stand-in for AutoCAD's geometry types: plain values, not the real product.
using System;
using System.Collections;
using System.Collections.Generic;

namespace Autodesk.AutoCAD.Geometry
{
    public struct Vector2d
    {
        public Vector2d(double x, double y) { X = x; Y = y; }
        public double X { get; }
        public double Y { get; }
        public static Vector2d operator /(Vector2d v, double d) => new Vector2d(v.X / d, v.Y / d);
    }

    public struct Point2d
    {
        public Point2d(double x, double y) { X = x; Y = y; }
        public double X { get; }
        public double Y { get; }
        public static Vector2d operator -(Point2d a, Point2d b) => new Vector2d(a.X - b.X, a.Y - b.Y);
        public static Point2d operator +(Point2d p, Vector2d v) => new Point2d(p.X + v.X, p.Y + v.Y);
        public override string ToString() => "(" + X + "," + Y + ")";
    }

    public struct Point3d
    {
        public Point3d(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; }
        public double Y { get; }
        public double Z { get; }
        public bool IsEqualTo(Point3d p) => Math.Abs(X - p.X) < 1e-10 && Math.Abs(Y - p.Y) < 1e-10 && Math.Abs(Z - p.Z) < 1e-10;
        /// <summary>
        /// The matrix is ignored and the point comes back unchanged; AutoCAD's TransformBy applies
        /// the matrix to the point.
        /// </summary>
        public Point3d TransformBy(Matrix3d m) => this;
        public static bool operator ==(Point3d a, Point3d b) => a.X == b.X && a.Y == b.Y && a.Z == b.Z;
        public static bool operator !=(Point3d a, Point3d b) => !(a == b);
        public override bool Equals(object obj) => obj is Point3d p && p == this;
        public override int GetHashCode() => X.GetHashCode() ^ Y.GetHashCode() ^ Z.GetHashCode();
        public override string ToString() => "(" + X + "," + Y + "," + Z + ")";
    }

    /// <summary>Only the identity: the stand-in's user coordinate system is the world's.</summary>
    public struct Matrix3d
    {
        public static Matrix3d Identity => default(Matrix3d);
        public Matrix3d Inverse() => this;
    }

    /// <summary>A box; a new one with no points is the empty box at the origin, which
    /// AddExtents grows to take the other in.</summary>
    public struct Extents3d
    {
        public Extents3d(Point3d min, Point3d max) { MinPoint = min; MaxPoint = max; }
        public Point3d MinPoint { get; private set; }
        public Point3d MaxPoint { get; private set; }

        public void AddExtents(Extents3d other)
        {
            MinPoint = new Point3d(Math.Min(MinPoint.X, other.MinPoint.X), Math.Min(MinPoint.Y, other.MinPoint.Y), Math.Min(MinPoint.Z, other.MinPoint.Z));
            MaxPoint = new Point3d(Math.Max(MaxPoint.X, other.MaxPoint.X), Math.Max(MaxPoint.Y, other.MaxPoint.Y), Math.Max(MaxPoint.Z, other.MaxPoint.Z));
        }

        /// <summary>
        /// This does nothing here; AutoCAD's TransformBy moves the box by the matrix.
        /// </summary>
        public void TransformBy(Matrix3d m) { }
    }

    public class Point2dCollection : IEnumerable<Point2d>
    {
        private readonly List<Point2d> points = new List<Point2d>();
        public int Count => points.Count;
        public Point2d this[int i] => points[i];
        public int Add(Point2d p) { points.Add(p); return points.Count - 1; }
        public IEnumerator<Point2d> GetEnumerator() => points.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class Point3dCollection : IEnumerable<Point3d>
    {
        private readonly List<Point3d> points = new List<Point3d>();
        public Point3dCollection() { }
        public Point3dCollection(Point3d[] points) { this.points.AddRange(points); }
        public int Count => points.Count;
        public Point3d this[int i] => points[i];
        public int Add(Point3d p) { points.Add(p); return points.Count - 1; }
        public IEnumerator<Point3d> GetEnumerator() => points.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
