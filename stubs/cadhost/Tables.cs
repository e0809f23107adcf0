// Stand-in for the host API (not the real host): symbol tables, dictionaries, Xrecords and result buffers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum DxfCode
    {
        Start = 0, Text = 1, BlockName = 2, LayerName = 8,
        ExtendedDataAsciiString = 1000, ExtendedDataRegAppName = 1001, ExtendedDataReal = 1040
    }

    public struct TypedValue
    {
        public short TypeCode { get; }
        public object Value { get; }
        public TypedValue(int typeCode, object value) { TypeCode = (short)typeCode; Value = value; }
        /// <summary>The value as the host stores it: a text group code (0-9, 300-309, 1000-1003, 1005) keeps a string,
        /// so a null text is stored as "".</summary>
        internal TypedValue Stored()
        {
            int c = TypeCode;
            bool text = c >= 0 && c <= 9 || c >= 300 && c <= 309 || c >= 1000 && c <= 1003 || c == 1005;
            return Value == null && text ? new TypedValue(c, "") : this;
        }
        public override string ToString() => "(" + TypeCode + "," + Value + ")";
    }

    public class ResultBuffer : DisposableWrapper, IEnumerable
    {
        readonly List<TypedValue> values = new List<TypedValue>();
        public ResultBuffer() { }
        public ResultBuffer(params TypedValue[] values) { this.values.AddRange(values); }
        public void Add(TypedValue value) => values.Add(value);
        public TypedValue[] AsArray() => values.ToArray();
        public IEnumerator GetEnumerator() => values.GetEnumerator();
    }

    /// <summary>Walks ids; the host's enumerators of tables and blocks.</summary>
    public abstract class IdEnumerator : IEnumerator<ObjectId>
    {
        readonly List<ObjectId> ids;
        int i = -1;
        internal IdEnumerator(IEnumerable<ObjectId> ids) { this.ids = ids.ToList(); }
        public ObjectId Current => ids[i];
        object IEnumerator.Current => Current;
        public bool MoveNext() => ++i < ids.Count;
        public void Reset() => i = -1;
        public void Dispose() { }
    }
    public sealed class SymbolTableEnumerator : IdEnumerator { internal SymbolTableEnumerator(IEnumerable<ObjectId> ids) : base(ids) { } }
    public sealed class BlockTableRecordEnumerator : IdEnumerator { internal BlockTableRecordEnumerator(IEnumerable<ObjectId> ids) : base(ids) { } }

    public abstract class SymbolTableRecord : DBObject
    {
        string name = "";
        public string Name { get => name; set { W(); name = value; } }
        /// <summary>Records that come from an external reference carry "xref|name".</summary>
        public bool IsDependent => name.Contains("|");
        internal override string DxfName => ClassName.Substring(4).Replace("TableRecord", "").ToUpperInvariant();
    }

    /// <summary>A table of named records; names compare without case; enumeration skips erased records.</summary>
    public abstract class SymbolTable : DBObject, IEnumerable, IContainer
    {
        internal List<ObjectId> records = new List<ObjectId>();
        internal ObjectId Find(string name) =>
            records.FirstOrDefault(i => !i.IsErased && string.Equals(((SymbolTableRecord)i.Obj).Name, name, StringComparison.OrdinalIgnoreCase));
        public bool Has(string name) => !Find(name).IsNull;
        public bool Has(ObjectId id) => records.Contains(id) && !id.IsErased;
        public ObjectId this[string name] => GetAt(name);
        internal ObjectId GetAt(string name)
        {
            var id = Find(name);
            return id.IsNull ? throw new Exception(ErrorStatus.KeyNotFound, name) : id;
        }
        public ObjectId Add(SymbolTableRecord record)
        {
            W();
            if (db == null) throw new Exception(ErrorStatus.NotInDatabase);
            if (Has(record.Name)) throw new Exception(ErrorStatus.DuplicateKey, record.Name);
            return AddRecord(record);
        }
        internal ObjectId AddRecord(SymbolTableRecord record)
        {
            var id = db.Add(record, this);
            records.Add(id);
            return id;
        }
        void IContainer.Drop(ObjectId id) => records.Remove(id);
        public SymbolTableEnumerator GetEnumerator() => new SymbolTableEnumerator(records.Where(i => !i.IsErased));
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public class BlockTable : SymbolTable { }
    public class LayerTable : SymbolTable { }
    public class TextStyleTable : SymbolTable { }
    public class LinetypeTable : SymbolTable { }
    public class RegAppTable : SymbolTable { }
    public class DimStyleTable : SymbolTable { }

    public class RegAppTableRecord : SymbolTableRecord { }

    public class LayerTableRecord : SymbolTableRecord
    {
        Colors.Color color = Colors.Color.FromColorIndex(Colors.ColorMethod.ByAci, 7);
        bool isFrozen, isOff, isLocked, isPlottable = true;
        LineWeight lineWeight = LineWeight.ByLineWeight;
        public Colors.Color Color { get => color; set { W(); color = value; } }
        public bool IsFrozen { get => isFrozen; set { W(); isFrozen = value; } }
        public bool IsOff { get => isOff; set { W(); isOff = value; } }
        public bool IsLocked { get => isLocked; set { W(); isLocked = value; } }
        public bool IsPlottable { get => isPlottable; set { W(); isPlottable = value; } }
        public LineWeight LineWeight { get => lineWeight; set { W(); lineWeight = value; } }
    }

    public class TextStyleTableRecord : SymbolTableRecord
    {
        string fileName = "txt";
        public string FileName { get => fileName; set { W(); fileName = value; } }
    }


    /// <summary>A block definition: its entities in order of appending.</summary>
    public class BlockTableRecord : SymbolTableRecord, IEnumerable, IContainer
    {
        public static string ModelSpace => "*Model_Space";
        internal static string PaperSpace => "*Paper_Space";
        internal List<ObjectId> entities = new List<ObjectId>();
        Point3d origin;
        string pathName = "", comments = "";
        internal ObjectId layoutId, drawOrderTableId;
        public Point3d Origin { get => origin; set { W(); origin = value; } }
        public string PathName { get => pathName; set { W(); pathName = value; } }
        public string Comments { get => comments; set { W(); comments = value; } }
        public ObjectId LayoutId => layoutId;
        /// <summary>The block's draw order table, made on first use.</summary>
        public ObjectId DrawOrderTableId
        {
            get
            {
                if (drawOrderTableId.IsNull && db != null) drawOrderTableId = db.Add(new DrawOrderTable(), this);
                return drawOrderTableId;
            }
        }
        public bool IsLayout => Name.StartsWith("*Model_Space", StringComparison.OrdinalIgnoreCase) || Name.StartsWith("*Paper_Space", StringComparison.OrdinalIgnoreCase);
        public bool IsAnonymous => Name.StartsWith("*") && !IsLayout;
        public bool IsFromExternalReference => pathName.Length > 0;
        internal override string DxfName => "BLOCK_RECORD";

        public ObjectId AppendEntity(Entity entity)
        {
            W();
            if (db == null) throw new Exception(ErrorStatus.NotInDatabase);
            var id = db.Add(entity, this);
            entities.Add(id);
            return id;
        }
        void IContainer.Drop(ObjectId id) => entities.Remove(id);
        public BlockTableRecordEnumerator GetEnumerator() => new BlockTableRecordEnumerator(entities.Where(i => !i.IsErased));
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal IEnumerable<Entity> Entities => entities.Where(i => !i.IsErased).Select(i => (Entity)i.Obj);

        /// <summary>
        /// Both arguments are ignored in this stub. It returns only the block references in the
        /// database whose BlockTableRecord is this record. In AutoCAD, passing false for directOnly
        /// also returns references that reach this block through nested blocks.
        /// </summary>
        public ObjectIdCollection GetBlockReferenceIds(bool directOnly, bool forceValidity) =>
            new ObjectIdCollection(db == null ? new ObjectId[0] :
                db.Objects.OfType<BlockReference>().Where(r => !r.IsErased && r.BlockTableRecord == ObjectId).Select(r => r.ObjectId).ToArray());
    }

    public struct DBDictionaryEntry
    {
        public string Key { get; }
        public ObjectId Value { get; }
        internal DBDictionaryEntry(string key, ObjectId value) { Key = key; Value = value; }
        public static implicit operator DictionaryEntry(DBDictionaryEntry e) => new DictionaryEntry(e.Key, e.Value);
    }

    /// <summary>Named entries, sorted by key without case.</summary>
    public class DBDictionary : DBObject, IEnumerable, IContainer
    {
        internal List<DBDictionaryEntry> entries = new List<DBDictionaryEntry>();
        int Index(string key) => entries.FindIndex(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase));
        public int Count => entries.Count;
        public bool Contains(string key) => Index(key) >= 0;
        public bool Contains(ObjectId id) => entries.Any(e => e.Value == id);
        /// <summary>The id under the key, boxed.</summary>
        public object this[string key] => GetAt(key);
        public ObjectId GetAt(string key)
        {
            int i = Index(key);
            return i < 0 ? throw new Exception(ErrorStatus.KeyNotFound, key) : entries[i].Value;
        }
        /// <summary>Puts the object under the key (making it resident); an object already there is erased.</summary>
        public ObjectId SetAt(string key, DBObject value)
        {
            W();
            if (db == null) throw new Exception(ErrorStatus.NotInDatabase);
            return Put(key, value);
        }
        internal ObjectId Put(string key, DBObject value)
        {
            int i = Index(key);
            if (i >= 0) { var old = entries[i].Value.Obj; if (old != value) old.MarkErased(); entries.RemoveAt(i); }
            var id = value.db == null ? db.Add(value, this) : value.ObjectId;
            int at = entries.FindIndex(e => string.Compare(e.Key, key, StringComparison.OrdinalIgnoreCase) > 0);
            entries.Insert(at < 0 ? entries.Count : at, new DBDictionaryEntry(key, id));
            return id;
        }
        public void Remove(string key)
        {
            W();
            int i = Index(key);
            if (i < 0) throw new Exception(ErrorStatus.KeyNotFound, key);
            entries.RemoveAt(i);
        }
        public void Remove(ObjectId objId)
        {
            W();
            if (entries.RemoveAll(e => e.Value == objId) == 0) throw new Exception(ErrorStatus.KeyNotFound);
        }
        void IContainer.Drop(ObjectId id) => entries.RemoveAll(e => e.Value == id);
        public IEnumerator<DBDictionaryEntry> GetEnumerator() => entries.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        internal override string DxfName => "DICTIONARY";
    }

    public class Xrecord : DBObject
    {
        List<TypedValue> data = new List<TypedValue>();
        public ResultBuffer Data
        {
            get => data.Count == 0 ? null : new ResultBuffer(data.ToArray());
            set { W(); data = value == null ? new List<TypedValue>() : value.AsArray().Select(v => v.Stored()).ToList(); }
        }
        internal override string DxfName => "XRECORD";
    }

    public static class SymbolUtilityServices
    {
        public static ObjectId GetBlockModelSpaceId(Database db) => db.ModelSpace.ObjectId;
    }
}
