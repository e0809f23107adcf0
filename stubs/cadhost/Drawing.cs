// Stand-in for the host API (not the real host): the drawing database and the host services.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using Exception = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum FileOpenMode { OpenForReadAndAllShare = 3 }
    public enum DwgVersion { AC1014 = 21, AC1015 = 23, AC1027 = 31, AC1032 = 33, Current = 33 }
    public enum FindFileHint { Default = 0, CompiledShapeFile = 2 }

    /// <summary>A drawing: objects by handle, the symbol tables and the named-objects dictionary.</summary>
    public partial class Database : IDisposable
    {
        readonly Dictionary<long, DBObject> objects = new Dictionary<long, DBObject>();
        internal long nextHandle = 1;
        public TransactionManager TransactionManager { get; }
        public ObjectId BlockTableId { get; internal set; }
        public ObjectId LayerTableId { get; internal set; }
        public ObjectId TextStyleTableId { get; internal set; }
        public ObjectId LinetypeTableId { get; internal set; }
        public ObjectId RegAppTableId { get; internal set; }
        public ObjectId DimStyleTableId { get; internal set; }
        public ObjectId NamedObjectsDictionaryId { get; internal set; }
        public ObjectId MLeaderStyleDictionaryId => Nod.GetAt("ACAD_MLEADERSTYLE");
        public string Filename { get; internal set; } = "";

        public Database() : this(true, false) { }
        public Database(bool buildDefaultDrawing, bool noDocument)
        {
            TransactionManager = new TransactionManager(this);
            Init();
        }

        /// <summary>The standard objects every drawing holds.</summary>
        internal void Init()
        {
            objects.Clear();
            nextHandle = 1;
            BlockTableId = Add(new BlockTable(), null);
            LayerTableId = Add(new LayerTable(), null);
            TextStyleTableId = Add(new TextStyleTable(), null);
            LinetypeTableId = Add(new LinetypeTable(), null);
            RegAppTableId = Add(new RegAppTable(), null);
            DimStyleTableId = Add(new DimStyleTable(), null);
            NamedObjectsDictionaryId = Add(new DBDictionary(), null);
            var bt = (BlockTable)BlockTableId.Obj;
            bt.AddRecord(new BlockTableRecord { Name = BlockTableRecord.ModelSpace });
            bt.AddRecord(new BlockTableRecord { Name = BlockTableRecord.PaperSpace });
            ((LayerTable)LayerTableId.Obj).AddRecord(new LayerTableRecord { Name = "0" });
            ((TextStyleTable)TextStyleTableId.Obj).AddRecord(new TextStyleTableRecord { Name = "Standard" });
            foreach (var n in new[] { "ByBlock", "ByLayer", "Continuous" }) ((LinetypeTable)LinetypeTableId.Obj).AddRecord(new LinetypeTableRecord { Name = n });
            ((RegAppTable)RegAppTableId.Obj).AddRecord(new RegAppTableRecord { Name = "ACAD" });
            ((DimStyleTable)DimStyleTableId.Obj).AddRecord(new DimStyleTableRecord { Name = "Standard" });
            Nod.Put("ACAD_MLEADERSTYLE", new DBDictionary());
            ((DBDictionary)MLeaderStyleDictionaryId.Obj).Put("Standard", new MLeaderStyle { Name = "Standard" });
        }

        internal string CurrentLayerName = "0";
        internal DBDictionary Nod => (DBDictionary)NamedObjectsDictionaryId.Obj;
        internal RegAppTable RegAppTable() => (RegAppTable)RegAppTableId.Obj;
        internal BlockTableRecord ModelSpace => (BlockTableRecord)((BlockTable)BlockTableId.Obj).GetAt(BlockTableRecord.ModelSpace).Obj;
        internal IEnumerable<DBObject> Objects => objects.Values;

        /// <summary>Makes the object resident: a new handle, this database, the owner; a running transaction takes it
        /// as newly created (and drops it again if it ends without Commit).</summary>
        internal ObjectId Add(DBObject o, DBObject owner)
        {
            if (o.db != null) throw new Exception(ErrorStatus.InvalidInput, "already in a database");
            if (RegAppTableId.Obj is RegAppTable apps)
                foreach (var tv in o.xdata)
                    if (tv.TypeCode == (short)DxfCode.ExtendedDataRegAppName && !apps.Has((string)tv.Value)) throw new Exception(ErrorStatus.RegappIdNotFound, (string)tv.Value);
            if (o.handle == 0 || objects.ContainsKey(o.handle)) o.handle = nextHandle;
            nextHandle = Math.Max(nextHandle, o.handle + 1);
            o.db = this;
            o.ownerId = owner == null ? ObjectId.Null : owner.ObjectId;
            objects[o.handle] = o;
            TransactionManager.TopTransaction?.Created(o);
            o.OnAdded();
            return o.ObjectId;
        }

        /// <summary>Takes an object out of the database (rollback of its creation).</summary>
        internal void Remove(DBObject o)
        {
            objects.Remove(o.handle);
            if (o.ownerId.Obj is IContainer c) c.Drop(o.ObjectId);
            o.db = null; o.openMode = null;
        }

        public ObjectId GetObjectId(bool createIfNotFound, Handle objHandle, int identifier)
        {
            if (objects.TryGetValue(objHandle.Value, out var o)) return o.ObjectId;
            throw new Exception(ErrorStatus.KeyNotFound, "handle " + objHandle);
        }

        /// <summary>Adds the block of a standard arrowhead the drawing lacks. The one known here is _DOT: a filled dot of
        /// diameter 1 (a closed polyline of two half circles, width 0.5) at the origin.</summary>
        internal void LoadArrowBlock(string name)
        {
            var bt = (BlockTable)BlockTableId.Obj;
            if (!string.Equals(name, "_DOT", StringComparison.OrdinalIgnoreCase) || bt.Has(name)) return;
            var btr = new BlockTableRecord { Name = "_DOT" };
            bt.AddRecord(btr);
            var dot = new Polyline();
            dot.AddVertexAt(0, new Geometry.Point2d(-0.25, 0), 1, 0.5, 0.5);
            dot.AddVertexAt(1, new Geometry.Point2d(0.25, 0), 1, 0.5, 0.5);
            dot.Closed = true;
            btr.AppendEntity(dot);
        }

        /// <summary>Takes the external reference's block out of the block table.</summary>
        public void DetachXref(ObjectId xrefId)
        {
            var btr = (BlockTableRecord)xrefId.Obj;
            if (!btr.IsFromExternalReference) throw new Exception(ErrorStatus.InvalidInput, "not an external reference");
            btr.MarkErased();
        }

        /// <summary>True once disposed; the content stays readable here.</summary>
        public bool IsDisposed { get; private set; }
        public void Dispose() { IsDisposed = true; }
    }

    /// <summary>A container of owned ids, which gives up an id whose creation is rolled back.</summary>
    internal interface IContainer { void Drop(ObjectId id); }

    public abstract class HostApplicationServices
    {
        static Database working;
        public static Database WorkingDatabase
        {
            get => working;
            set => working = value;
        }
        /// <summary>The host's own services: FindFile looks the name up as given, then beside the drawing and the host.</summary>
        public static HostApplicationServices Current { get; } = new HostServices();
        public abstract string FindFile(string fileName, Database database, FindFileHint hint);
    }

    internal sealed class HostServices : HostApplicationServices
    {
        public override string FindFile(string fileName, Database database, FindFileHint hint)
        {
            foreach (var dir in new[] { "", System.IO.Path.GetDirectoryName(database?.Filename ?? ""), AppDomain.CurrentDomain.BaseDirectory })
            {
                var p = dir == "" ? fileName : System.IO.Path.Combine(dir ?? "", System.IO.Path.GetFileName(fileName));
                if (System.IO.File.Exists(p)) return System.IO.Path.GetFullPath(p);
            }
            throw new Exception(ErrorStatus.FileNotFound, fileName);
        }
    }
}
