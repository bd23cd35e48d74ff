// Stand-in for AutoCAD's dictionaries, Xrecords and symbol tables: plain in-memory objects,
// not the real product.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DxfCode { Start = 0, Text = 1, Operator = -4, BinaryChunk = 310 }

    public struct TypedValue
    {
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        public short TypeCode { get; }
        public object Value { get; }
    }

    public class ResultBuffer : IEnumerable, IDisposable
    {
        private readonly TypedValue[] values;
        public ResultBuffer(params TypedValue[] values) { this.values = (TypedValue[])values.Clone(); }
        public TypedValue[] AsArray() => (TypedValue[])values.Clone();
        public IEnumerator GetEnumerator() => values.GetEnumerator();
        /// <summary>
        /// Dispose frees nothing here; AutoCAD's ResultBuffer releases the native buffer behind it.
        /// </summary>
        public void Dispose() { }
    }

    public class ObjectIdCollection : IEnumerable
    {
        private readonly List<ObjectId> ids = new List<ObjectId>();
        public ObjectIdCollection() { }
        public ObjectIdCollection(ObjectId[] ids) { this.ids.AddRange(ids); }
        public int Count => ids.Count;
        public ObjectId this[int i] => ids[i];
        public int Add(ObjectId id) { ids.Add(id); return ids.Count - 1; }
        public bool Contains(ObjectId id) => ids.Contains(id);
        public IEnumerator GetEnumerator() => ids.GetEnumerator();
    }

    public class Xrecord : DBObject
    {
        public ResultBuffer Data { get; set; }
    }

    /// <summary>A dictionary of named objects; an object set into it joins the drawing.</summary>
    public class DBDictionary : DBObject, IEnumerable
    {
        private readonly Dictionary<string, ObjectId> entries = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);

        public int Count => entries.Count;
        public bool Contains(string key) => entries.ContainsKey(key);

        public ObjectId GetAt(string key) =>
            entries.TryGetValue(key, out var id) ? id : throw new Runtime.Exception("eKeyNotFound");

        public ObjectId SetAt(string key, DBObject obj)
        {
            if (obj.ObjectId.IsNull) Database.Add(obj);
            obj.OwnerId = ObjectId;
            entries[key] = obj.ObjectId;
            return obj.ObjectId;
        }

        public ObjectId Remove(string key)
        {
            var id = GetAt(key);
            entries.Remove(key);
            return id;
        }

        public IEnumerator GetEnumerator() => entries.GetEnumerator();
    }

    public static class SymbolUtilityServices
    {
        /// <summary>Refuses an empty name or one with characters a symbol name cannot hold.</summary>
        public static void ValidateSymbolName(string name, bool allowVerticalBar)
        {
            if (string.IsNullOrWhiteSpace(name) || name.IndexOfAny("<>/\\\":;?*=`".ToCharArray()) >= 0
                || (!allowVerticalBar && name.Contains("|")))
                throw new Runtime.Exception("eInvalidInput");
        }
    }

    public class SymbolTableRecord : DBObject
    {
        public string Name { get; set; }
        public bool IsDependent => Name != null && Name.Contains("|");
    }

    public class LayerTableRecord : SymbolTableRecord { }

    public class BlockTableRecord : SymbolTableRecord, IEnumerable
    {
        public const string ModelSpace = "*Model_Space";
        private readonly List<ObjectId> entities = new List<ObjectId>();

        public ObjectId AppendEntity(Entity entity)
        {
            Database.Add(entity);
            entity.OwnerId = ObjectId;
            entities.Add(entity.ObjectId);
            return entity.ObjectId;
        }

        public IEnumerator GetEnumerator() => entities.Where(id => !id.IsErased).GetEnumerator();
    }

    public class SymbolTable : DBObject, IEnumerable
    {
        private readonly Dictionary<string, ObjectId> records = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);

        public bool Has(string name) => records.ContainsKey(name);

        public ObjectId this[string name] =>
            records.TryGetValue(name, out var id) ? id : throw new Runtime.Exception("eKeyNotFound");

        public ObjectId Add(SymbolTableRecord record)
        {
            if (Has(record.Name)) throw new Runtime.Exception("eDuplicateRecordName");
            if (record.ObjectId.IsNull) Database.Add(record);
            record.OwnerId = ObjectId;
            records[record.Name] = record.ObjectId;
            return record.ObjectId;
        }

        public IEnumerator GetEnumerator() => records.Values.ToList().GetEnumerator();
    }

    public class LayerTable : SymbolTable { }

    public class BlockTable : SymbolTable { }

    public class ViewTableRecord : SymbolTableRecord
    {
        public Geometry.Point2d CenterPoint { get; set; }
        public double Height { get; set; }
        public double Width { get; set; }
    }
}
