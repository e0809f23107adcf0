/*
 * Adds geometry to the blocks of the active drawing and batch-edits text inside blocks of drawings
 * on disk. The PSM_SKVA_EDIT command gets block references from model space through get_elems,
 * then reopens each one in its own transaction. It explodes each block into memory and draws new
 * lines and rectangular polylines from the exploded lines and hatches, using acad_Func helpers.
 * myMain walks a list of paths: for each directory it recurses through ProcessDirectory_L2. That
 * method opens matching DWG files without showing them, changes MText in the block definitions
 * they use, and saves each file in place.
 */
using System;
using System.IO;
using System.Collections.Generic;

using System.Windows.Forms;
using ZwSoft.ZwCAD.DatabaseServices;
using ZwSoft.ZwCAD.Runtime;
using ZwSoft.ZwCAD.Geometry;
using ZwSoft.ZwCAD.EditorInput;
using ZwSoft.ZwCAD.ApplicationServices;
using milevo;

public class psm_connamds
{

    /// <summary>
    /// Walks every entity in the model space of the working database and keeps the ones whose type
    /// matches CLASSNAME. Only "BLOCK" (block references) and "HATCH" (hatches) match; any other
    /// name gives an empty list. The returned entities were opened in a transaction that is
    /// disposed on return, so callers should use only their ObjectId and reopen them.
    /// </summary>
    public List<Entity> get_elems(string CLASSNAME)
    {

        List<Entity> outList = new List<Entity>();
        Document doc = ZwSoft.ZwCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
        Database db = HostApplicationServices.WorkingDatabase;
        using (Transaction Tr = db.TransactionManager.StartTransaction())
        {
            // Model space is found through the database itself, so this works the same whichever
            // layout is current.
            BlockTableRecord btr = (BlockTableRecord)Tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);

            foreach (ObjectId ObjId in btr)
            {
                Entity Ent = (Entity)Tr.GetObject(ObjId, OpenMode.ForRead);
                switch (CLASSNAME)
                {
                    case "BLOCK":
                        {
                            if (Ent is BlockReference)
                            {
                                outList.Add(Ent as BlockReference);

                            }
                            break;
                        }
                    case "HATCH":
                        {
                            if (Ent is Hatch)
                            {
                                outList.Add(Ent as Hatch);

                            }
                            break;
                        }

                }


            }
            Tr.Commit();
        }
        return outList;
    }



        [ZwSoft.ZwCAD.Runtime.CommandMethodAttribute("PSM_SKVA_EDIT")]
        public void COMM_SKVA_EIDT()
    {

        List<Entity> ent = get_elems("BLOCK");
        MessageBox.Show(ent.Count.ToString());

        Database db = HostApplicationServices.WorkingDatabase;
        using (Transaction tr = db.TransactionManager.StartTransaction())
        {
        foreach (Entity blockEnt in ent)
        {
            BlockReference block = (BlockReference)tr.GetObject(blockEnt.ObjectId, OpenMode.ForRead);
            DBObjectCollection entColl = new DBObjectCollection();
            Extents3d geExtents = block.GeometricExtents;
            // Horizontal midpoint of the whole block, e.g. MinX 10 and MaxX 30 give 20; the narrow
            // hatch branch centres its strip on it.
            double center = geExtents.MinPoint.X + (((geExtents.MaxPoint.X - (geExtents.MinPoint.X))) / 2);
            // Explode fills entColl with new entities that are not in the database, and the block
            // reference itself stays as it was.
            block.Explode(entColl);
            if (entColl != null)
            {
                foreach (Entity Ent in entColl)
                {
                    if (Ent is Line)
                    {
                        Extents3d extents = Ent.GeometricExtents;
                        double width = extents.MaxPoint.X - extents.MinPoint.X;
                        double x = (Ent as Line).StartPoint.Y;
                        double y = (Ent as Line).EndPoint.Y;
                        // Only lines whose ends share a Y, within 0.001, pass; x holds that common
                        // Y.
                        if (Math.Abs(x - y) < 0.001)
                        {


                            // Draws the middle third of the horizontal line at its Y, e.g. X from
                            // 0 to 9 (width 9) gives a new line from 3 to 6.
                            Line line = new Line(new Point3d(extents.MinPoint.X + (width / 3), x, 0), new Point3d(extents.MaxPoint.X - (width / 3), x, 0));
                            acad_Func.add_Ent(line);
                        }

                    }
                    if (Ent is Hatch)
                    {
                        // Any exception here discards only the work on this hatch, and the loop
                        // goes on with the next exploded entity.
                        try
                        {
                            Extents3d extents = Ent.GeometricExtents;
                            double width = extents.MaxPoint.X - extents.MinPoint.X;
                            double x = extents.MinPoint.X + (width / 2);
                            // Divisor for the width: the rectangles in the wider-hatch branches
                            // cover one third of the hatch width.
                            double y = 3;
                            // A hatch narrower than 3.01 gets a strip 0.5 wide, running from the
                            // hatch's lowest to its highest Y and centred on the block's midpoint,
                            // not on the hatch.
                            if (width < 3.01)
                            {

                                Polyline pol = new Polyline();
                                // AddVertexAt with index 0 puts each new vertex first, so the
                                // stored order is the reverse of the calls; with Closed set, the
                                // shape is still the same rectangle.
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(center + 0.25, extents.MinPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(center + 0.25, extents.MaxPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(center - 0.25, extents.MaxPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(center - 0.25, extents.MinPoint.Y), 0, 0, 0);

                                pol.Closed = true;
                                pol.ColorIndex = 1;
                                acad_Func.add_Ent(pol);
                                ObjectId id = acad_Func.add_Ent(Ent);
                                acad_Func.acadnet_Hath_LoopsObj_ByID(id, pol, HatchLoopTypes.External);

                                ObjectId oldHatchL = acad_Func.add_Ent(Ent);
                                acad_Func.SetColor_EntById(oldHatchL, 6);
                            }

                            else if (x > center)
                            {

                                Polyline pol = new Polyline();
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(extents.MinPoint.X - 0.5, extents.MinPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(extents.MinPoint.X - 0.5, extents.MaxPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(extents.MinPoint.X + width / y, extents.MaxPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(extents.MinPoint.X + width / y, extents.MinPoint.Y), 0, 0, 0);
                                pol.Closed = true;
                                acad_Func.add_Ent(pol);
                                ObjectId id2 = acad_Func.add_Ent(Ent);
                                acad_Func.acadnet_Hath_LoopsObj_ByID(id2, pol, HatchLoopTypes.Polyline);

                                acad_Func.add_Ent(Ent);

                            }
                            else
                            {

                                Polyline pol = new Polyline();
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(extents.MaxPoint.X - width / y, extents.MinPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(extents.MaxPoint.X - width / y, extents.MaxPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(extents.MaxPoint.X + 0.5, extents.MaxPoint.Y), 0, 0, 0);
                                pol.AddVertexAt(0, new ZwSoft.ZwCAD.Geometry.Point2d(extents.MaxPoint.X + 0.5, extents.MinPoint.Y), 0, 0, 0);
                                pol.Closed = true;
                                acad_Func.add_Ent(pol);
                                ObjectId id = acad_Func.add_Ent(Ent);
                                acad_Func.acadnet_Hath_LoopsObj_ByID(id, pol, HatchLoopTypes.Polyline);

                                acad_Func.add_Ent(Ent);
                            }
                        }
                        catch { }
                    }
                }
            }


        }
        tr.Commit();
        }
    }


    /// <summary>
    /// Treats each argument as either a file or a directory. Paths that are neither are skipped.
    /// fileCount is passed by reference through every level of the directory recursion, and the
    /// message at the end shows its final total.
    /// </summary>
    public void myMain(string[] args)
    {
        int fileCount = 0;
        foreach (string item in args)
        {
           
                
                if (File.Exists(item))
                {

                    ProcessFile(item);
                }
                else if (Directory.Exists(item))
                {

                  ProcessDirectory_L2(item, ref fileCount);
                }

                




            }
        
        MessageBox.Show("обработано " + fileCount + " файлов");

    }

    public void ProcessFile(string s)
    {




    }

    /// <summary>
    /// Handles the files of one directory, then recurses into its subdirectories. k goes up by one
    /// for each block reference found in the model space of a drawing that is handled.
    /// </summary>
    public void ProcessDirectory_L2 (string targetDirectory, ref int k)
    {
        // An error while listing or handling files is dropped, and the subdirectory step below
        // still runs.
        try
        {
            string[] fileEntries = Directory.GetFiles(targetDirectory);
            foreach (string file in fileEntries)
            {
                string fileUP = file.ToUpper();
                // Matches against the uppercased full path, so the word can be in a folder name as
                // well as in the file name.
                bool flada = (fileUP.IndexOf("ГЕОЛОГИЯ") != -1);
                string ex = Path.GetExtension(fileUP);
                if (ex.ToUpper() == ".DWG")
                {

             
                    if (flada)

                    {

                        // A database with no default objects and no document, so the file can be
                        // read and saved without opening it in the editor.
                        using (Database db1 = new Database(false, true))
                        {

                            try
                            {
                              
                                // FileShare.ReadWrite lets the file be read even when another
                                // process has it open.
                                db1.ReadDwgFile(fileUP, FileShare.ReadWrite, false, null);
                                using (Transaction transact = db1.TransactionManager.StartTransaction())
                                {
                                    BlockTable blTabl = (BlockTable)transact.GetObject(db1.BlockTableId, OpenMode.ForWrite);
                                    BlockTableRecord blTablR = (BlockTableRecord)transact.GetObject(blTabl[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
                                    HashSet<ObjectId> done = new HashSet<ObjectId>();
                                    foreach (ObjectId objId2 in blTablR)
                                    {
                                        DBObject entity2 = transact.GetObject(objId2, OpenMode.ForWrite);



                                        {
                                            if (entity2 is BlockReference)
                                            {
                                                BlockReference br = entity2 as BlockReference;
                                                k = k + 1;
                                                ObjectId objId3 = br.BlockTableRecord;
                                                // HashSet.Add returns false for a definition that
                                                // was already handled, so only its first insert
                                                // leads into the edit below.
                                                if (!done.Add(objId3)) continue;
                                                // Changes are made to the block definition, so every
                                                // insert of the same block shows them, and a block
                                                // inserted several times is edited once.
                                                BlockTableRecord btr = (BlockTableRecord)transact.GetObject(objId3, OpenMode.ForWrite);
                                                foreach (ObjectId objId in btr)
                                                {
                                                    DBObject item = transact.GetObject(objId, OpenMode.ForWrite);
                                                    if (item is MText)
                                                    {
                                                        MText mt = item as MText;
                                                        string stz = mt.Text.ToUpper();
                                                        // Matching is done on uppercase copies, so either
                                                        // marker is found whatever its case. Only MText is
                                                        // looked at; single-line DBText in the block is left
                                                        // as it is.
                                                        if (stz.IndexOf("скв.".ToUpper()) != -1 || stz.IndexOf("Абс.отм.".ToUpper()) != -1)
                                                        {
                                                            // Only text containing the second marker is moved
                                                            // down 20 drawing units, keeping its X.
                                                            if (stz.IndexOf("Абс.отм.".ToUpper()) != -1) { mt.Location = new Point3d(mt.Location.X, mt.Location.Y - 20, 0); }
                                                              
                                                            mt.TextHeight = 144;
                                                            // The width is doubled each time the definition is
                                                            // visited, so repeated runs keep widening the text.
                                                            mt.Width = 2 * mt.Width;
                                                            mt.ColorIndex = 7;
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }

                                    transact.Commit();
                                }
                                db1.CloseInput(true);
                                // Writes to the uppercased path in the AC1014 (R14) DWG format,
                                // whatever format the file was read in.
                                db1.SaveAs(fileUP, DwgVersion.AC1014);
                            }
                            catch (System.Exception ex_) { MessageBox.Show(ex_.Message); }
                        }





                    }


                }



            }



        }
        catch
        {


        }


        // A separate try, so an unreadable subdirectory list only stops the recursion below this
        // directory.
        try
        {
            string[] subDirectory = Directory.GetDirectories(targetDirectory);
            foreach (string subDir in subDirectory)
            {
                ProcessDirectory_L2(subDir, ref k);

            }


        }
        catch
        {

        }
    }


}
