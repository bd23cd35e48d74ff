// Stand-in for the COM side of AutoCAD and Civil 3D: plain objects over the same in-memory
// drawings as the managed stand-in, not the real product.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.ApplicationServices;
using CivilDb = Autodesk.Civil.DatabaseServices;

namespace Autodesk.AutoCAD.Interop
{
    public interface IAcadDocument
    {
        string Name { get; }
        string Path { get; }
        string FullName { get; }
    }

    public interface IAcadApplication
    {
        AcadDocument ActiveDocument { get; }
        object GetInterfaceObject(string progId);
    }

    public class AcadDocument : IAcadDocument
    {
        internal AcadDocument(Document doc) { Document = doc; }
        internal Document Document { get; }
        public string FullName => Document.Database.Filename;
        public string Name => System.IO.Path.GetFileName(FullName);
        public string Path => System.IO.Path.GetDirectoryName(FullName);
    }

    public class AcadApplication : IAcadApplication
    {
        internal static readonly AcadApplication Instance = new AcadApplication();

        public AcadDocument ActiveDocument => (AcadDocument)Application.DocumentManager.MdiActiveDocument?.AcadDocument;

        /// <summary>Civil 3D's application object is had by its ProgID, of any version.</summary>
        public object GetInterfaceObject(string progId)
        {
            if (progId.StartsWith("AeccXUiLand.AeccApplication", StringComparison.OrdinalIgnoreCase))
                return AECC.Interop.UiLand.AeccApplication.Instance;
            // Every other ProgID throws here; AutoCAD loads any registered COM class by its
            // ProgID.
            throw new System.Runtime.InteropServices.COMException("Problem in loading application: " + progId);
        }
    }
}

namespace Autodesk.AECC.Interop.UiLand
{
    using Autodesk.AECC.Interop.Land;

    public interface IAeccDocument
    {
        AeccAlignments AlignmentsSiteless { get; }
        AeccSites Sites { get; }
        AeccDatabase Database { get; }
    }

    public interface IAeccApplication
    {
        AeccDocument ActiveDocument { get; }
    }

    public class AeccDocument : IAeccDocument
    {
        internal AeccDocument(Document doc) { Database = new AeccDatabase(doc); }
        public AeccDatabase Database { get; }
        public AeccAlignments AlignmentsSiteless => Database.AlignmentsSiteless;
        public AeccSites Sites => Database.Sites;
    }

    public class AeccApplication : IAeccApplication
    {
        internal static readonly AeccApplication Instance = new AeccApplication();
        private readonly Dictionary<Document, AeccDocument> docs = new Dictionary<Document, AeccDocument>();

        public AeccDocument ActiveDocument
        {
            get
            {
                var doc = Application.DocumentManager.MdiActiveDocument;
                if (doc == null) return null;
                if (!docs.TryGetValue(doc, out var d)) docs[doc] = d = new AeccDocument(doc);
                return d;
            }
        }
    }
}

namespace Autodesk.AECC.Interop.Land
{
    public enum AeccStationEquationType { aeccIncreasing = 1, aeccDecreasing = 2 }
    public enum AeccSideToAlignmentType { aeccSideToAlignmentLeft = 1, aeccSideToAlignmentRight = 2, aeccSideToAlignmentBoth = 3 }
    public enum AeccStationType { aeccAll = 0x7FFF }

    public class AeccDatabase
    {
        private readonly Document doc;
        internal AeccDatabase(Document doc) { this.doc = doc; }

        private IEnumerable<CivilDb.Alignment> Alignments => doc.Database.All<CivilDb.Alignment>();

        public AeccAlignments AlignmentsSiteless =>
            new AeccAlignments(Alignments.Where(a => a.SiteName == "").Select(a => (AeccAlignment)a.AcadObject), null);

        public AeccSites Sites =>
            new AeccSites(Alignments.Where(a => a.SiteName != "").GroupBy(a => a.SiteName).Select(g => new AeccSite(g.Key, g)));
    }

    public class AeccCollection<T> : IEnumerable
    {
        protected readonly List<T> items;
        internal AeccCollection(IEnumerable<T> items) { this.items = items.ToList(); }
        public int Count => items.Count;
        public T Item(int index) => items[index];
        public IEnumerator GetEnumerator() => items.GetEnumerator();
    }

    public class AeccSite
    {
        internal AeccSite(string name, IEnumerable<CivilDb.Alignment> alignments)
        {
            Name = name;
            Alignments = new AeccAlignments(alignments.Select(a => (AeccAlignment)a.AcadObject), this);
        }
        public string Name { get; }
        public AeccAlignments Alignments { get; }
    }

    public class AeccSites : AeccCollection<AeccSite>
    {
        internal AeccSites(IEnumerable<AeccSite> sites) : base(sites) { }
    }

    public class AeccAlignments : AeccCollection<AeccAlignment>
    {
        internal AeccAlignments(IEnumerable<AeccAlignment> algs, AeccSite site) : base(algs)
        {
            foreach (var a in items) a.Parent = site;
        }
    }

    public class AeccStationEquation
    {
        private readonly CivilDb.StationEquationData data;
        internal AeccStationEquation(CivilDb.StationEquationData data) { this.data = data; }
        public double RawStationBack => data.RawStationBack;
        public double StationBack => data.StationBack;
        public double StationAhead => data.StationAhead;
        public AeccStationEquationType Type => data.Increasing ? AeccStationEquationType.aeccIncreasing : AeccStationEquationType.aeccDecreasing;
    }

    public class AeccStationEquations : AeccCollection<AeccStationEquation>
    {
        internal AeccStationEquations(IEnumerable<AeccStationEquation> eqs) : base(eqs) { }
    }

    public class AeccAlignmentStation
    {
        internal AeccAlignmentStation(double station, double e, double n) { Station = station; Easting = e; Northing = n; }
        public double Station { get; }
        public double Easting { get; }
        public double Northing { get; }
    }

    public class AeccAlignmentStations : AeccCollection<AeccAlignmentStation>
    {
        internal AeccAlignmentStations(IEnumerable<AeccAlignmentStation> s) : base(s) { }
    }

    public class AeccPoint
    {
        public double Easting { get; set; }
        public double Northing { get; set; }
    }

    public class AeccSampleLineGroup
    {
        public string Name { get; set; }
    }

    public class AeccSampleLineGroups : AeccCollection<AeccSampleLineGroup>
    {
        /// <summary>
        /// This collection is always empty here; Civil 3D lists the sample line groups that belong
        /// to the alignment.
        /// </summary>
        internal AeccSampleLineGroups() : base(new AeccSampleLineGroup[0]) { }
    }

    public class AeccSection
    {
        public double LengthLeft { get; set; }
        public double LengthRight { get; set; }
    }

    public class AeccAlignment
    {
        private readonly CivilDb.Alignment alg;
        internal AeccAlignment(CivilDb.Alignment alg) { this.alg = alg; }

        public string Name => alg.Name;
        public double StartingStation => alg.StartingStation;
        public double EndingStation => alg.EndingStation;
        public double StationIndexIncrement => alg.StationIndexIncrement;
        public object Parent { get; internal set; }
        public AeccStationEquations StationEquations =>
            new AeccStationEquations(alg.Equations.Select(e => new AeccStationEquation(e)));
        public AeccSampleLineGroups SampleLineGroups { get; } = new AeccSampleLineGroups();

        /// <summary>Points along the centerline every minor increment and at its ends.</summary>
        public AeccAlignmentStations GetStations(AeccStationType type, double major, double minor)
        {
            var list = new List<AeccAlignmentStation>();
            // The station type is ignored here, and major is only used when minor is not above
            // zero; Civil 3D returns the kinds of station that are asked for.
            double step = minor > 0 ? minor : major;
            for (double s = StartingStation; ; s += step)
            {
                if (s > EndingStation) s = EndingStation;
                alg.PointAt(s, out var x, out var y, out _, out _);
                list.Add(new AeccAlignmentStation(s, x, y));
                if (s >= EndingStation || step <= 0) break;
            }
            return new AeccAlignmentStations(list);
        }

        public void StationOffset(double easting, double northing, ref double station, ref double offset) =>
            alg.StationOffsetOf(easting, northing, out station, out offset);

        /// <summary>Offsets to another alignment at a station; throws where either has no point.</summary>
        public void DistanceToAlignment(double station, AeccAlignment other, ref double left, ref double right, AeccSideToAlignmentType side)
        {
            if (!alg.PointAt(station, out var x, out var y, out _, out _))
                throw new ArgumentException("Station out of range");
            other.alg.StationOffsetOf(x, y, out var st, out var off);
            if (!other.alg.PointAt(st, out _, out _, out _, out _)) throw new ArgumentException("No offset alignment at station");
            left = -off;
            right = off;
        }
    }
}
