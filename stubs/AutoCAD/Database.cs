// Stand-in for AutoCAD's drawing database: a plain in-memory drawing read from a small XML
// drawing file of the stand-in's own, not the real product or its file format.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using Autodesk.Civil.DatabaseServices;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }

    public struct Handle
    {
        public Handle(long value) { Value = value; }
        public long Value { get; }
        public override string ToString() => Value.ToString("X");
    }

    public struct ObjectId : IEquatable<ObjectId>
    {
        internal ObjectId(Database db, long handle) { Database = db; Number = handle; }
        internal long Number { get; }
        public Database Database { get; }
        public static readonly ObjectId Null = default(ObjectId);
        public bool IsNull => Database == null;
        public bool IsValid => !IsNull && Database.Find(Number) != null;
        public bool IsErased => IsNull || Database.Find(Number) == null;
        public bool IsEffectivelyErased => IsErased;
        public Handle Handle => new Handle(Number);
        public DBObject GetObject(OpenMode mode) => Database.Find(Number) ?? throw new Runtime.Exception("eNullObjectId");
        public bool Equals(ObjectId other) => Database == other.Database && Number == other.Number;
        public override bool Equals(object obj) => obj is ObjectId o && Equals(o);
        public override int GetHashCode() => Number.GetHashCode();
        public static bool operator ==(ObjectId a, ObjectId b) => a.Equals(b);
        public static bool operator !=(ObjectId a, ObjectId b) => !a.Equals(b);
        public override string ToString() => "(" + Number + ")";
    }

    public class DBObject : IDisposable
    {
        public ObjectId ObjectId { get; internal set; }
        public Handle Handle => ObjectId.Handle;
        public Database Database => ObjectId.Database;
        public bool IsErased { get; private set; }
        public ObjectId OwnerId { get; internal set; }
        public ObjectId ExtensionDictionary { get; internal set; }

        public void Erase()
        {
            IsErased = true;
            Database?.Remove(this);
        }

        public void UpgradeOpen() { }
        public void DowngradeOpen() { }

        public virtual void Dispose() { }
    }

    public static class HostApplicationServices
    {
        public static Database WorkingDatabase => ApplicationServices.Application.DocumentManager.MdiActiveDocument?.Database;
    }

    public class TransactionManager
    {
        internal TransactionManager(Database db) { this.db = db; }
        private readonly Database db;
        internal readonly List<Transaction> Active = new List<Transaction>();

        /// <summary>Starts a transaction, which stays open until it is committed, aborted or
        /// disposed; a disposed database starts none.</summary>
        public Transaction StartTransaction()
        {
            if (db.IsDisposed) throw new ObjectDisposedException("Database");
            var tr = new Transaction(db);
            Active.Add(tr);
            return tr;
        }

        /// <summary>The innermost open transaction, or null.</summary>
        public Transaction TopTransaction => Active.Count > 0 ? Active[Active.Count - 1] : null;
    }

    public class Transaction : IDisposable
    {
        private readonly Database db;
        internal Transaction(Database db) { this.db = db; }

        public DBObject GetObject(ObjectId id, OpenMode mode) => GetObject(id, mode, false, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased) => GetObject(id, mode, openErased, false);
        public DBObject GetObject(ObjectId id, OpenMode mode, bool openErased, bool forceOpenOnLockedLayer)
        {
            if (id.IsNull) throw new Runtime.Exception("eNullObjectId");
            return id.GetObject(mode);
        }

        public void AddNewlyCreatedDBObject(DBObject obj, bool add) { }
        public void Commit() => db.TransactionManager.Active.Remove(this);
        public void Abort() => db.TransactionManager.Active.Remove(this);
        public void Dispose() => db.TransactionManager.Active.Remove(this);
    }

    internal interface IVertexOwner
    {
        IEnumerable<DBObject> VertexObjects { get; }
    }

    public class Database : IDisposable
    {
        private readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
        private long nextHandle = 0x100;

        public Database()
        {
            TransactionManager = new TransactionManager(this);
            var nod = new DBDictionary();
            Add(nod);
            NamedObjectsDictionaryId = nod.ObjectId;
            var layers = new LayerTable();
            Add(layers);
            LayerTableId = layers.ObjectId;
            layers.Add(new LayerTableRecord { Name = "0" });
            var blocks = new BlockTable();
            Add(blocks);
            BlockTableId = blocks.ObjectId;
            blocks.Add(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
        }

        public ObjectId NamedObjectsDictionaryId { get; }
        public ObjectId LayerTableId { get; }
        public ObjectId BlockTableId { get; }

        public string Filename { get; private set; } = "";
        public TransactionManager TransactionManager { get; }

        internal void Add(DBObject obj)
        {
            obj.ObjectId = new ObjectId(this, nextHandle++);
            objects.Add(obj.ObjectId.Number, obj);
            if (obj is IVertexOwner owner)
                foreach (var vertex in owner.VertexObjects) Add(vertex);
        }

        internal void Remove(DBObject obj) => objects.Remove(obj.ObjectId.Number);

        internal DBObject Find(long handle) => objects.TryGetValue(handle, out var o) ? o : null;

        internal IEnumerable<T> All<T>() where T : DBObject => objects.Values.OfType<T>();

        public ObjectId GetObjectId(bool createIfNotFound, Handle handle, int reserved)
        {
            if (Find(handle.Value) == null) throw new Runtime.Exception("eUnknownHandle");
            return new ObjectId(this, handle.Value);
        }

        /// <summary>Reads a drawing of the stand-in's own XML format: layers, surface styles and
        /// alignments, with their geometry as vertices, their station equations and their site.</summary>
        public static Database Open(string fileName)
        {
            var db = new Database { Filename = System.IO.Path.GetFullPath(fileName) };
            var root = XDocument.Load(fileName).Root;
            var layers = (LayerTable)db.Find(db.LayerTableId.Number);
            foreach (var l in root.Elements("Layer"))
                layers.Add(new LayerTableRecord { Name = (string)l.Attribute("name") });
            foreach (var st in root.Elements("SurfaceStyle"))
                db.Add(new Autodesk.Civil.DatabaseServices.Styles.SurfaceStyle { Name = (string)st.Attribute("name") });
            foreach (var a in root.Elements("Alignment"))
            {
                var alg = new Autodesk.Civil.Land.DatabaseServices.Alignment
                {
                    Name = (string)a.Attribute("name"),
                    SiteName = (string)a.Attribute("site") ?? "",
                    StartingStation = Num(a, "start"),
                    StationIndexIncrement = a.Attribute("stationIndexIncrement") == null ? 50 : Num(a, "stationIndexIncrement"),
                };
                alg.Vertices.AddRange(a.Elements("Vertex").Select(v => new[] { Num(v, "x"), Num(v, "y") }));
                foreach (var e in a.Elements("Equation"))
                    alg.Equations.Add(new StationEquationData(Num(e, "rawBack"), Num(e, "back"), Num(e, "ahead"),
                        (string)e.Attribute("type") != "Decreasing"));
                db.Add(alg);
            }
            return db;
        }

        private static double Num(XElement e, string name) =>
            double.Parse((string)e.Attribute(name), CultureInfo.InvariantCulture);

        /// <summary>Disposing a document's database frees the drawing under the open document:
        /// it takes no transaction after that.</summary>
        public bool IsDisposed { get; private set; }
        public void Dispose() { IsDisposed = true; }
    }
}
