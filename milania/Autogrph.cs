/*
 * Lists the dwg files in one fixed folder and opens each one as a side database. It collects the
 * model-space entities and their combined extents, then opens every model-space object for write
 * in a second transaction and commits it. The database is disposed before the next file.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.DatabaseServices;
using milania;

public class Autogrph
{
    public void execute()
    {
        string rootPath = "C:\\Users\\user\\Desktop\\НА ДОМ\\Выборка";
        List<string> files = WorkFile.LoadListFile(rootPath, "dwg");
        // LoadListFile returns null, not an empty list, when the folder is missing or no file
        // matches.
        if (files == null) return;
        foreach (string f in files)
        {
            // OpenDwgDatabase returns null when a read fails, so that file is skipped; a using
            // block over a null reference disposes nothing.
            using (Database db = dwgloader.OpenDwgDatabase(f))
            if (db != null)
            {
                Extents2d ext = new Extents2d();
                List<Entity> ents = dwgloader.GetAllEnt(db, ref ext);
                using (Transaction acTrans = db.TransactionManager.StartTransaction())
                {
                    BlockTable blkTbl = (BlockTable)acTrans.GetObject(db.BlockTableId, OpenMode.ForRead);
                    BlockTableRecord modelSpace = (BlockTableRecord)acTrans.GetObject(blkTbl[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
                    BlockTableRecordEnumerator blkEnum = modelSpace.GetEnumerator();
                    blkEnum.Reset();
                    while (blkEnum.MoveNext())
                    {
                        DBObject dbo = acTrans.GetObject(blkEnum.Current, OpenMode.ForWrite);
                    }
                    acTrans.Commit();
                }
            }
        }
    }
}
