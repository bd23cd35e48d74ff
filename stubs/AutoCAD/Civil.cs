// Stand-in for Civil 3D's managed objects: a plain in-memory model, not the real product.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;

namespace Autodesk.Civil.DatabaseServices
{
    public class Entity : Autodesk.AutoCAD.DatabaseServices.Entity
    {
        /// <summary>The COM-side object of this entity.</summary>
        public virtual object AcadObject => null;
    }

    public sealed class StationEquationData
    {
        public StationEquationData(double rawBack, double back, double ahead, bool increasing)
        {
            RawStationBack = rawBack; StationBack = back; StationAhead = ahead; Increasing = increasing;
        }
        public double RawStationBack { get; }
        public double StationBack { get; }
        public double StationAhead { get; }
        public bool Increasing { get; }
    }

    public partial class Alignment : Entity
    {
        private object com;
        public string Name { get; set; }
        public string SiteName { get; set; } = "";
        public double StartingStation { get; set; }
        public double StationIndexIncrement { get; set; } = 50;
        /// <summary>The centerline as a polyline of plan vertices (x, y).</summary>
        public List<double[]> Vertices { get; } = new List<double[]>();
        public List<StationEquationData> Equations { get; } = new List<StationEquationData>();

        public double Length
        {
            get
            {
                double len = 0;
                for (int i = 1; i < Vertices.Count; i++)
                    len += Dist(Vertices[i - 1], Vertices[i]);
                return len;
            }
        }

        public double EndingStation => StartingStation + Length;

        public override object AcadObject => com ?? (com = new Autodesk.AECC.Interop.Land.AeccAlignment(this));

        private static double Dist(double[] a, double[] b) => Math.Sqrt((b[0] - a[0]) * (b[0] - a[0]) + (b[1] - a[1]) * (b[1] - a[1]));

        /// <summary>The plan point and unit direction at a raw station, or false off the alignment.</summary>
        internal bool PointAt(double station, out double x, out double y, out double dx, out double dy)
        {
            x = y = dx = dy = 0;
            double s = station - StartingStation;
            if (Vertices.Count < 2 || s < -1e-9 || s > Length + 1e-9) return false;
            for (int i = 1; i < Vertices.Count; i++)
            {
                double seg = Dist(Vertices[i - 1], Vertices[i]);
                if (s <= seg + 1e-9 || i == Vertices.Count - 1)
                {
                    dx = (Vertices[i][0] - Vertices[i - 1][0]) / seg;
                    dy = (Vertices[i][1] - Vertices[i - 1][1]) / seg;
                    x = Vertices[i - 1][0] + dx * s;
                    y = Vertices[i - 1][1] + dy * s;
                    return true;
                }
                s -= seg;
            }
            return false;
        }

        /// <summary>The raw station and signed offset (right positive) of a plan point, from its
        /// nearest point on the centerline.</summary>
        internal void StationOffsetOf(double px, double py, out double station, out double offset)
        {
            station = StartingStation; offset = double.MaxValue;
            double along = 0, best = double.MaxValue;
            for (int i = 1; i < Vertices.Count; i++)
            {
                var a = Vertices[i - 1]; var b = Vertices[i];
                double seg = Dist(a, b), ux = (b[0] - a[0]) / seg, uy = (b[1] - a[1]) / seg;
                double t = Math.Max(0, Math.Min(seg, (px - a[0]) * ux + (py - a[1]) * uy));
                double cx = a[0] + ux * t, cy = a[1] + uy * t;
                double d = Math.Sqrt((px - cx) * (px - cx) + (py - cy) * (py - cy));
                if (d < best)
                {
                    best = d;
                    station = StartingStation + along + t;
                    offset = uy * (px - a[0]) - ux * (py - a[1]);
                }
                along += seg;
            }
        }
    }
}

namespace Autodesk.Civil.Land.DatabaseServices
{
    /// <summary>The older name of the Civil 3D alignment, kept for plug-ins built against it.</summary>
    public class Alignment : Autodesk.Civil.DatabaseServices.Alignment { }
}
