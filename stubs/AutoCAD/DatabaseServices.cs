// A stand-in for AutoCAD's .NET API (Autodesk.AutoCAD.DatabaseServices), for running this plug-in here:
// only the members it calls. The drawing database keeps its objects in memory: the block table with model
// and paper space, entities in draw order, the named objects dictionary with the image dictionary.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Drawing;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using AcException = Autodesk.AutoCAD.Runtime.Exception;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public enum OpenMode { ForRead = 0, ForWrite = 1, ForNotify = 2 }

    public enum Unit { None = 0, Millimeter = 2, Centimeter = 3, Meter = 4, Kilometer = 5, Inch = 6, Foot = 7 }

    [Flags]
    public enum ImageDisplayOptions { Show = 1, ShowUnaligned = 2, Clip = 4, Transparent = 8 }

    /// <summary>Identifies an object of a database; the default value is the null id.</summary>
    public struct ObjectId : IEquatable<ObjectId>
    {
        internal ObjectId(DBObject target) { Target = target; }
        internal DBObject Target { get; }
        public static ObjectId Null => default(ObjectId);
        public bool IsNull => Target == null;
        public bool IsErased => Target != null && Target.IsErased;
        public bool Equals(ObjectId other) => ReferenceEquals(Target, other.Target);
        public override bool Equals(object obj) => obj is ObjectId other && Equals(other);
        public override int GetHashCode() => Target == null ? 0 : Target.Handle.GetHashCode();
        public static bool operator ==(ObjectId a, ObjectId b) => a.Equals(b);
        public static bool operator !=(ObjectId a, ObjectId b) => !a.Equals(b);
        public override string ToString() => "(" + (Target?.Handle ?? 0) + ")";
    }

    public class ObjectIdCollection : Collection<ObjectId>
    {
    }

    public class DBObject : IDisposable
    {
        public Database Database { get; internal set; }
        internal long Handle { get; set; }
        public ObjectId ObjectId => Database == null ? ObjectId.Null : new ObjectId(this);
        public bool IsErased { get; private set; }
        public virtual void Erase() { IsErased = true; }
        /// <summary>
        /// Both do nothing, because objects here have no open mode to raise or lower.
        /// </summary>
        public void UpgradeOpen() { }
        public void DowngradeOpen() { }
        /// <summary>Closes the managed wrapper; an object in a database stays there.</summary>
        public void Dispose() { }
    }

    public class Entity : DBObject
    {
        public string Layer { get; set; } = "0";
    }

    public class Viewport : Entity
    {
        public Point2d ViewCenter { get; set; }
        public double ViewHeight { get; set; }
    }

    public class ViewTableRecord : DBObject
    {
        public Point2d CenterPoint { get; set; }
        public double Height { get; set; }
        public double Width { get; set; }
    }

    public class BlockTable : DBObject
    {
        internal readonly Dictionary<string, ObjectId> Records = new Dictionary<string, ObjectId>(StringComparer.OrdinalIgnoreCase);
        public ObjectId this[string key] => Records.TryGetValue(key, out var id) ? id : throw new AcException(ErrorStatus.KeyNotFound);
    }

    public class BlockTableRecord : DBObject, IEnumerable<ObjectId>
    {
        public static string ModelSpace => "*Model_Space";
        public static string PaperSpace => "*Paper_Space";
        public string Name { get; set; }
        public ObjectId DrawOrderTableId { get; internal set; }
        internal DrawOrderTable DrawOrder => (DrawOrderTable)DrawOrderTableId.Target;

        /// <summary>Adds the entity to this block's database and puts it on top of the draw order.</summary>
        public ObjectId AppendEntity(Entity entity)
        {
            // No check that this record was opened for write, which AutoCAD requires before
            // appending.
            Database.Add(entity);
            DrawOrder.Order.Add(entity.ObjectId);
            return entity.ObjectId;
        }

        public IEnumerator<ObjectId> GetEnumerator() => DrawOrder.Order.Where(id => !id.IsErased).ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>The order in which a block's entities are drawn, the first at the bottom.</summary>
    public class DrawOrderTable : DBObject
    {
        internal readonly List<ObjectId> Order = new List<ObjectId>();
        public void MoveToBottom(ObjectIdCollection ids) { Order.RemoveAll(ids.Contains); Order.InsertRange(0, ids); }
    }

    /// <summary>A dictionary of named objects; keys are case-insensitive, kept in insertion order.</summary>
    public class DBDictionary : DBObject, IEnumerable
    {
        readonly List<KeyValuePair<string, ObjectId>> entries = new List<KeyValuePair<string, ObjectId>>();
        int IndexOf(string key) => entries.FindIndex(e => string.Equals(e.Key, key, StringComparison.OrdinalIgnoreCase));
        public bool Contains(string entryName) => IndexOf(entryName) >= 0;
        public ObjectId GetAt(string entryName) { int i = IndexOf(entryName); return i < 0 ? throw new AcException(ErrorStatus.KeyNotFound) : entries[i].Value; }

        /// <summary>Adds the object to the database when it isn't there yet, and files it under the key;
        /// an object already filed under that key is erased.</summary>
        public ObjectId SetAt(string searchKey, DBObject newValue)
        {
            if (newValue.Database == null) Database.Add(newValue);
            int i = IndexOf(searchKey);
            var entry = new KeyValuePair<string, ObjectId>(searchKey, newValue.ObjectId);
            if (i < 0) entries.Add(entry);
            else
            {
                if (entries[i].Value != entry.Value) entries[i].Value.Target.Erase();
                entries[i] = entry;
            }
            return newValue.ObjectId;
        }

        public ObjectId Remove(string key) { var id = GetAt(key); entries.RemoveAt(IndexOf(key)); return id; }
        public void Remove(ObjectId objectId)
        {
            int i = entries.FindIndex(e => e.Value == objectId);
            if (i < 0) throw new AcException(ErrorStatus.KeyNotFound);
            entries.RemoveAt(i);
        }

        /// <summary>Enumerates System.Collections.DictionaryEntry items: the key and the object's ObjectId.</summary>
        public IEnumerator GetEnumerator() => entries.Select(e => new DictionaryEntry(e.Key, e.Value)).ToList().GetEnumerator();
    }

    public class RasterImageDef : DBObject
    {
        const string ImageDictionaryName = "ACAD_IMAGE_DICT";
        public string SourceFileName { get; set; }
        public Unit ResolutionUnits { get; set; }
        internal Image Picture { get; private set; }

        /// <summary>Reads the image file into memory (a copy, so the file stays free).</summary>
        public void Load()
        {
            using (var stream = new MemoryStream(File.ReadAllBytes(SourceFileName)))
            using (var image = Image.FromStream(stream))
                Picture = new Bitmap(image);
        }

        /// <summary>Erasing a definition detaches the image: its references are erased with it.</summary>
        public override void Erase()
        {
            base.Erase();
            if (Database != null)
                foreach (var image in Database.Objects.OfType<RasterImage>().Where(i => i.ImageDefId == ObjectId)) image.Erase();
        }

        public static ObjectId GetImageDictionary(Database database)
        {
            var named = database.NamedObjects;
            return named.Contains(ImageDictionaryName) ? named.GetAt(ImageDictionaryName) : ObjectId.Null;
        }

        public static ObjectId CreateImageDictionary(Database database)
        {
            var existing = GetImageDictionary(database);
            return existing.IsNull ? database.NamedObjects.SetAt(ImageDictionaryName, new DBDictionary()) : existing;
        }

        /// <summary>The file's name without extension, numbered when the dictionary already has it.</summary>
        public static string SuggestName(DBDictionary imageDictionary, string filePath)
        {
            string name = Path.GetFileNameWithoutExtension(filePath), suggestion = name;
            for (int n = 1; imageDictionary.Contains(suggestion); n++) suggestion = name + n;
            return suggestion;
        }
    }

    public class RasterImage : Entity
    {
        public ObjectId ImageDefId { get; set; }
        public CoordinateSystem3d Orientation { get; set; }
        public ImageDisplayOptions DisplayOptions { get; set; } = ImageDisplayOptions.Show | ImageDisplayOptions.ShowUnaligned;
        public bool ShowImage
        {
            get => (DisplayOptions & ImageDisplayOptions.Show) != 0;
            set => DisplayOptions = value ? DisplayOptions | ImageDisplayOptions.Show : DisplayOptions & ~ImageDisplayOptions.Show;
        }
        public void AssociateRasterDef(RasterImageDef imageDef) { ImageDefId = imageDef.ObjectId; }
    }

    public class Database
    {
        long nextHandle = 1;
        internal readonly List<DBObject> Objects = new List<DBObject>();
        internal DBDictionary NamedObjects => (DBDictionary)NamedObjectsDictionaryId.Target;
        internal Viewport CurrentViewport { get; }

        public Database()
        {
            TransactionManager = new TransactionManager();
            var table = new BlockTable();
            Add(table);
            BlockTableId = table.ObjectId;
            foreach (var name in new[] { BlockTableRecord.ModelSpace, BlockTableRecord.PaperSpace })
            {
                var record = new BlockTableRecord { Name = name };
                Add(record);
                var order = new DrawOrderTable();
                Add(order);
                record.DrawOrderTableId = order.ObjectId;
                table.Records.Add(name, record.ObjectId);
            }
            var named = new DBDictionary();
            Add(named);
            NamedObjectsDictionaryId = named.ObjectId;
            CurrentViewport = new Viewport();
            Add(CurrentViewport);
        }

        internal void Add(DBObject obj)
        {
            obj.Database = this;
            obj.Handle = nextHandle++;
            Objects.Add(obj);
        }

        public ObjectId BlockTableId { get; }
        internal ObjectId NamedObjectsDictionaryId { get; }
        public TransactionManager TransactionManager { get; internal set; }
    }

    public class TransactionManager
    {
        public Transaction StartTransaction() => new Transaction();
    }

    /// <summary>Changes are made on the objects directly; Commit only ends the transaction.</summary>
    public class Transaction : IDisposable
    {
        /// <summary>
        /// The mode is ignored, so an object opened ForRead can still be changed. AutoCAD rejects
        /// that with eNotOpenForWrite.
        /// </summary>
        public DBObject GetObject(ObjectId id, OpenMode mode)
        {
            if (id.IsNull) throw new AcException(ErrorStatus.NullObjectId);
            if (id.IsErased) throw new AcException(ErrorStatus.WasErased);
            return id.Target;
        }
        /// <summary>
        /// Does nothing here. In AutoCAD this adds the new object to the transaction so that it is
        /// closed when the transaction ends.
        /// </summary>
        public void AddNewlyCreatedDBObject(DBObject obj, bool add) { }
        /// <summary>
        /// Commit and Dispose do nothing here, so a change stays whether or not Commit was called.
        /// In AutoCAD, disposing a transaction that was never committed aborts it and undoes its
        /// changes.
        /// </summary>
        public void Commit() { }
        public void Dispose() { }
    }

    public static class SymbolUtilityServices
    {
        public static ObjectId GetBlockModelSpaceId(Database db)
            => ((BlockTable)db.BlockTableId.Target)[BlockTableRecord.ModelSpace];
    }

    /// <summary>The stand-in has only model space: the current layout is always "Model".</summary>
    public class LayoutManager
    {
        public static LayoutManager Current { get; } = new LayoutManager();
        public string CurrentLayout => "Model";
    }
}
