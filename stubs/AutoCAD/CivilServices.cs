// Stand-in for Civil 3D's managed document, settings, styles and TIN surfaces: a plain
// in-memory model over the stand-in drawing, not the real product.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.Civil.DatabaseServices;
using Autodesk.Civil.DatabaseServices.Styles;
using Autodesk.Civil.Settings;

namespace Autodesk.Civil
{
    /// <summary>Thrown for a station or offset that has no point on the entity.</summary>
    public class PointNotOnEntityException : System.Exception
    {
        public PointNotOnEntityException(string message) : base(message) { }
    }

    public enum SurfaceBoundaryType { Outer = 0, Hide = 1, Show = 2, DataClip = 3 }
    public enum StationDelimiterCharacterType { Plus = 0, AmpersandAndPlus = 1, AmpersandAndMinus = 2, Underscore = 3, WhiteSpace = 4 }
    public enum StationFormatType { Standard = 0, Hughes = 1 }

    /// <summary>Where the delimiter stands: as many whole digits right of it as the value is
    /// above TwoDigitsAfter, the stand-in's origin of this scale.</summary>
    public enum StationDelimiterPositionType { TwoDigitsAfter = 0, OneDigit = 1, TwoDigits = 2, ThreeDigits = 3 }
}

namespace Autodesk.Civil.Settings
{
    public class Property<T>
    {
        public Property(T value) { Value = value; }
        public T Value { get; set; }
    }

    public class SettingsStation
    {
        public Property<StationDelimiterCharacterType> StationDelimiterCharacter { get; } = new Property<StationDelimiterCharacterType>(StationDelimiterCharacterType.Plus);
        public Property<StationFormatType> Format { get; } = new Property<StationFormatType>(StationFormatType.Standard);
        public Property<int> Precision { get; } = new Property<int>(2);
        public Property<StationDelimiterPositionType> StationDelimiterPosition { get; } = new Property<StationDelimiterPositionType>(StationDelimiterPositionType.TwoDigits);
        public Property<bool> DropDecimalForWholeNumbers { get; } = new Property<bool>(false);
    }

    public class SettingsStationIndexing
    {
        public Property<double> DefaultStationIndexIncrement { get; } = new Property<double>(100);
    }

    public class SettingsAlignment
    {
        public SettingsStation Station { get; } = new SettingsStation();
        public SettingsStationIndexing StationIndexing { get; } = new SettingsStationIndexing();
    }

    public class SettingsRoot
    {
        private readonly Dictionary<Type, object> settings = new Dictionary<Type, object>();
        public T GetSettings<T>() where T : new()
        {
            if (!settings.TryGetValue(typeof(T), out var s)) settings[typeof(T)] = s = new T();
            return (T)s;
        }
    }
}

namespace Autodesk.Civil.DatabaseServices.Styles
{
    public class SurfaceStyle : DBObject
    {
        public string Name { get; set; }
    }

    public class SurfaceStyleCollection : IEnumerable
    {
        private readonly Database db;
        internal SurfaceStyleCollection(Database db) { this.db = db; }
        public int Count => db.All<SurfaceStyle>().Count();
        public IEnumerator GetEnumerator() => db.All<SurfaceStyle>().Select(s => s.ObjectId).ToList().GetEnumerator();
    }

    public class StylesRoot
    {
        internal StylesRoot(Database db) { SurfaceStyles = new SurfaceStyleCollection(db); }
        public SurfaceStyleCollection SurfaceStyles { get; }
    }
}

namespace Autodesk.Civil.ApplicationServices
{
    public static class CivilApplication
    {
        private static readonly ConditionalWeakTable<Database, CivilDocument> docs = new ConditionalWeakTable<Database, CivilDocument>();

        /// <summary>The Civil 3D document of the active drawing.</summary>
        public static CivilDocument ActiveDocument =>
            docs.GetValue(HostApplicationServices.WorkingDatabase, db => new CivilDocument(db));
    }

    public class CivilDocument : IDisposable
    {
        private readonly Database db;
        internal CivilDocument(Database db)
        {
            this.db = db;
            Styles = new StylesRoot(db);
        }

        public StylesRoot Styles { get; }
        public SettingsRoot Settings { get; } = new SettingsRoot();

        public ObjectIdCollection GetAlignmentIds() =>
            new ObjectIdCollection(db.All<Alignment>().Select(a => a.ObjectId).ToArray());

        // The document stays with its drawing; disposing the wrapper does nothing.
        public void Dispose() { }
    }
}

namespace Autodesk.Civil.DatabaseServices
{
    public partial class Alignment
    {
        /// <summary>The plan point at a raw station and an offset, right of the centerline
        /// positive; a station off the alignment has no point.</summary>
        public void PointLocation(double station, double offset, ref double easting, ref double northing)
        {
            if (!PointAt(station, out var x, out var y, out var dx, out var dy))
                throw new PointNotOnEntityException("Station " + station + " is not on alignment " + Name);
            easting = x + dy * offset;
            northing = y - dx * offset;
        }
    }

    /// <summary>A group of entities added to a surface, with the 3D points they had then.</summary>
    public class SurfaceOperation
    {
        internal SurfaceOperation(ObjectIdCollection ids)
        {
            EntityIds = ids.Cast<ObjectId>().ToList();
            Points = EntityIds.Select(id => id.GetObject(OpenMode.ForRead)).OfType<Polyline3d>().Select(p => p.Points).ToList();
        }
        public IList<ObjectId> EntityIds { get; }
        public IList<IList<Point3d>> Points { get; }
        public string Description { get; set; } = "";
    }

    public class SurfaceDefinitionBreaklines : IEnumerable
    {
        private readonly List<SurfaceOperation> groups = new List<SurfaceOperation>();
        public int Count => groups.Count;
        public SurfaceOperation this[int index] => groups[index];

        public SurfaceOperation AddStandardBreaklines(ObjectIdCollection entities, double midOrdinateDistance, double maximumDistance, double weedingDistance, double weedingAngle)
        {
            var group = new SurfaceOperation(entities);
            groups.Add(group);
            return group;
        }

        public IEnumerator GetEnumerator() => groups.GetEnumerator();
    }

    public class SurfaceBoundary : SurfaceOperation
    {
        internal SurfaceBoundary(ObjectIdCollection ids, SurfaceBoundaryType type) : base(ids) { BoundaryType = type; }
        public SurfaceBoundaryType BoundaryType { get; }
    }

    public class SurfaceDefinitionBoundaries : IEnumerable
    {
        private readonly List<SurfaceBoundary> boundaries = new List<SurfaceBoundary>();
        public int Count => boundaries.Count;
        public SurfaceBoundary this[int index] => boundaries[index];

        public SurfaceBoundary AddBoundaries(ObjectIdCollection entities, double midOrdinateDistance, SurfaceBoundaryType type, bool useNonDestructiveBreakline)
        {
            var b = new SurfaceBoundary(entities, type);
            boundaries.Add(b);
            return b;
        }

        public IEnumerator GetEnumerator() => boundaries.GetEnumerator();
    }

    public class TinSurface : Entity
    {
        public string Name { get; set; }
        public string Description { get; set; } = "";
        public ObjectId StyleId { get; set; }
        public SurfaceDefinitionBreaklines BreaklinesDefinition { get; } = new SurfaceDefinitionBreaklines();
        public SurfaceDefinitionBoundaries BoundariesDefinition { get; } = new SurfaceDefinitionBoundaries();
        public int RebuildCount { get; private set; }

        public static ObjectId Create(Database db, string name)
        {
            var surface = new TinSurface { Name = name };
            db.Add(surface);
            return surface.ObjectId;
        }

        /// <summary>The stand-in keeps the definition; it does not triangulate.</summary>
        public void Rebuild() { RebuildCount++; }
    }
}
