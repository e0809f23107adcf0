/*
 * Helpers over the AutoCAD .NET API. They read a DWG into a database that has no document and
 * collect model-space entities together with their combined 2D extents. They also add an empty
 * named block definition to the active drawing or to a given database, displace an entity and
 * clone a list of entities. Create_block_From_Ents uses the list and extents that GetAllEnt
 * produces.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Windows;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.AutoCAD.Runtime;

namespace milania
{
    public static class dwgloader
    {

        //загрузчик
        public static Database OpenDwgDatabase(string dwgFileMame)
        {
            // Database(false, true) builds no default drawing content and ties the database to no
            // document, ready for ReadDwgFile.
            Database db = new Database(false, true);
            try
            {
                // FileShare.ReadWrite lets the file be read while another process has it open; any
                // failure disposes the database and returns null.
                db.ReadDwgFile(dwgFileMame, FileShare.ReadWrite, false, (string)null);
                return db;
            }
            catch { db.Dispose(); return null; }
        }

        public static List<Entity> GetAllEnt(Database openDb, ref Extents2d ext)
        {
            // The start values are inverted so the first entity's extents replace them; with no
            // entity they reach Extents2d unchanged.
            double minX = Double.MaxValue;
            double minY = Double.MaxValue;
            double maxX = Double.MinValue;
            double maxY = Double.MinValue;

            List<Entity> EntColl = null;
            if (openDb != null)
            {
                using (Transaction acTrans = openDb.TransactionManager.StartTransaction())
                {
                    // Open the Block table for read
                    BlockTable blkTi2 = (BlockTable)acTrans.GetObject(openDb.BlockTableId, OpenMode.ForRead);

                    BlockTableRecord blkTable = (BlockTableRecord)acTrans.GetObject(blkTi2[BlockTableRecord.ModelSpace], OpenMode.ForWrite);

                    BlockTableRecordEnumerator blkEnum = blkTable.GetEnumerator();
                    blkEnum.Reset();
                    while (blkEnum.MoveNext())
                    {
                        DBObject dbo = acTrans.GetObject(blkEnum.Current, OpenMode.ForRead);
                        if (dbo is Entity)
                        {
                            Entity ee = dbo as Entity;
                            if (EntColl == null) EntColl = new List<Entity>();
                            Extents3d ext3d = ee.GeometricExtents;
                            EntColl.Add(ee);
                            minX = Math.Min(ext3d.MinPoint.X, minX);
                            minY = Math.Min(ext3d.MinPoint.Y, minY);
                            maxX = Math.Max(ext3d.MaxPoint.X, maxX);
                            maxY = Math.Max(ext3d.MaxPoint.Y, maxY);
                        }
                    }
                    acTrans.Commit();
                }
            }
            ext = new Extents2d(new Point2d(minX, minY), new Point2d(maxX, maxY));
            // EntColl is null when the database is null or model space holds no entity.
            return EntColl;
        }
        //Добавляет блок по имени
        public static bool acadnet_Blocks_AddByName(string bName)
        {
            // Returns false when there is no active document or the name already exists, leaving
            // the table as is. Returns true only after a new empty block definition has been added
            // and committed.
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) return false;
            Database db = doc.Database;
            using (DocumentLock docLock = doc.LockDocument())
            using (Transaction dbTrans = db.TransactionManager.StartTransaction())
            {
                BlockTableRecord acBlkTblRec = new BlockTableRecord();
                acBlkTblRec.Name = bName;
                // Open the Block table for read   
                BlockTable acBlkTbl = dbTrans.GetObject(db.BlockTableId,
                    OpenMode.ForRead) as BlockTable;

                if (!acBlkTbl.Has(bName))
                {
                    // Open the Block table for write   
                    acBlkTbl.UpgradeOpen();
                    // Add the new block to the block table                 
                    acBlkTbl.Add(acBlkTblRec);
                    // Registering the new record with the transaction is what lets Commit keep it.
                    dbTrans.AddNewlyCreatedDBObject(acBlkTblRec, true);
                    dbTrans.Commit();
                    return true;
                }
                else
                {
                    dbTrans.Commit();
                }
                return false;
            }
        }

        //Перемещает примитив
        public static void acadnet_Primitive_move_3D_byEnt(ref Entity ent, Point3d distxy)
        {
            // The point's coordinates are used as the displacement vector; a failing transform is
            // swallowed and the entity stays where it was.
            try
            {
                Vector3d v = new Vector3d(distxy.X, distxy.Y, distxy.Z);
                Matrix3d m = Matrix3d.Displacement(v);
                ent.TransformBy(m);
            }
            catch { }
        }

        /// <summary>
        /// The same add-if-missing step as acadnet_Blocks_AddByName, but on the given database and
        /// without a document lock. retCode is 0 when the block existed and -1 when it was created,
        /// matching the false and true results.
        /// </summary>
        public static bool acadnet_blocks_GetByName(string bName, ref int retCode, Database db)
        {
            bool createdBlock = false;
            // Start a transaction
            using (Transaction acTrans = db.TransactionManager.StartTransaction())
            {
                // Открытие таблицы блоков для чтения
                BlockTable acBlkTbl;
                acBlkTbl = acTrans.GetObject(db.BlockTableId,
                                 OpenMode.ForRead) as BlockTable;
                if (acBlkTbl.Has(bName))
                {
                    retCode = 0;
                }
                else
                {
                    BlockTableRecord acBlkTblRec = new BlockTableRecord();
                    acBlkTblRec.Name = bName;
                    acBlkTbl.UpgradeOpen();
                    acBlkTbl.Add(acBlkTblRec);
                    acTrans.AddNewlyCreatedDBObject(acBlkTblRec, true);
                    createdBlock = true;
                    retCode = -1;
                }

                // Сохранить изменения
                acTrans.Commit();
                return createdBlock;
            }
        }
        public static BlockReference acadnet_Create_BlockReference(string bName)
        {
            try
            {
                return new BlockReference(new Point3d(0, 0, 0), new ObjectId());
            }
            catch { return null; }
        }

        public static void Create_block_From_Ents(List<Entity> lst, Extents2d ext2d, string BlkName)
        {
            // An empty list returns before any block is added.
            if (lst.Count == 0) return;
            acadnet_Blocks_AddByName(BlkName);
            //сдвиг к центру
            Point2d centerPoint = new Point2d(ext2d.MinPoint.X + (ext2d.MaxPoint.X - ext2d.MinPoint.X) / 2, ext2d.MinPoint.Y + (ext2d.MaxPoint.Y - ext2d.MinPoint.Y) / 2);
            // The entities come closed (GetAllEnt's transaction has ended): each is opened again to be cloned.
            using (Transaction acTrans = lst[0].Database.TransactionManager.StartTransaction())
            foreach (var ent in lst)
            {
                // The clone is displaced by the extents' center point: extents (0,0)-(10,4) give
                // center (5,2), so the clone shifts by +5, +2.
                Entity ent2 = (Entity)acTrans.GetObject(ent.ObjectId, OpenMode.ForRead).Clone();
                acadnet_Primitive_move_3D_byEnt(ref ent2, new Point3d(centerPoint.X, centerPoint.Y, 0));
            }
            return;
        }
    }
}
