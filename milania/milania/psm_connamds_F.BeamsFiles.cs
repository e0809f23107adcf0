/*
 * Chooses a numbered beam size for a communication from two heights, and provides AutoCAD commands
 * for batch drawing work. Calculate_Beam samples heights along the communication's axis and passes
 * them to CreateBeam's lookup table. It then places five pikets from the chosen beam's length and
 * height. The commands redraw parts of exploded blocks, copy or open matching DWG files, and
 * rewrite well-label MText in geology drawings found by a recursive folder walk. KadastrShema
 * holds shared lists that KadastrData fills with parcel outlines and centred labels, so init must
 * run first.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

using acadApp = Autodesk.AutoCAD.ApplicationServices.Core.Application;

using obmevel.psm_knl;

using obmevel;

using milevo;
using milania;
using System.Security.Policy;
using Autodesk.AutoCAD.BoundaryRepresentation;
using Autodesk.AutoCAD.Internal;

namespace milania
{
    public class Beam
    {
        public int Num { get; set; }
        public int Len { get; set; }

        public int H { get; set; }

        public int W { get; set; }

        public int fbs { get; set; }

        public double dob { get; set; }

        char del = ':';

        /// <summary>
        /// Taken from the current culture when the beam is created, and used both when writing and
        /// when reading dob.
        /// </summary>
        string dsep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        /// <summary>
        /// h1 is ht less the beam height (hb / 1000) and 0.15. fbs is the number of whole 0.6 steps
        /// in h1, and dob is what is left over. Example: ht 2.5 and hb 300 give h1 2.05, fbs 3 and
        /// dob about 0.25. Truncate rounds toward zero, so h1 -0.1 gives fbs 0 and dob -0.1.
        /// </summary>
        public Beam(int n, int L, int hb, double ht, int w = 500)
        {
            Num = n; Len = L; H = hb; W = w;
            double h1 = ht - ((double)hb)/1000 - 0.15;
            fbs = (int) (Math.Truncate(h1 / 0.6));
            dob = h1 - ((double)fbs) * 0.6;
        }
        /// <summary>
        /// Reads the six colon-separated fields in ToString's order: Num, Len, H, W, fbs, dob. A
        /// missing or malformed field jumps to the catch, which keeps the fields already read and
        /// sets H to 0, so H of 0 marks a failed parse.
        /// </summary>
        public Beam(string s)
        {
            try
            {
                string[] q = s.Split(del);
                Num = Convert.ToInt32(q[0]);
                Len = Convert.ToInt32(q[1]);
                H = Convert.ToInt32(q[2]);
                W = Convert.ToInt32(q[3]);
                fbs = Convert.ToInt32(q[4]);
                // Commas and dots both become the current culture's separator, so a value written
                // under either culture still parses.
                dob = Convert.ToDouble(q[5].Replace(",",".").Replace(".",dsep));
            }
            catch { H = 0; }
        }
        public override string ToString()
        {
            return Num.ToString() + del + Len.ToString() + del + H.ToString() + del + W.ToString() + del + fbs.ToString() + del + dob.ToString().Replace(",",".").Replace(".",dsep);
        }
    }

    public static class psm_contructions_elements
    {
        /// <summary>
        /// The early checks return null and leave axes untouched. They require automatic
        /// calculation set to "Да", a project diameter of at most 350 and IsColVis(true). When
        /// CreateBeam finds no beam, axes has already been replaced by a new array with only
        /// entries 1 and 4 filled.
        /// </summary>
        public static Beam Calculate_Beam(psm_Kernel.Communic t, ref psm_Kernel.piket[] axes)
        {
            if (t.AutoCalcBeam != "Да") return null;
            int Dia = t.GetProjectDia(false);
            if (Dia > 350) return null;
            if (!t.IsColVis(true)) return null; ;
        
            psm_Kernel.DataColdec rcol = t.GetRightCol();
            double ez = rcol.TopZem();
            // Dividing by 2000 halves cDia and scales it by 1/1000. The same scaling is applied
            // below to the left well's cDia, the project diameter and GetDF.
            double rq = rcol.cDia / 2000.0;
            double X = t.AXE.GetBase().x;
            axes = new psm_Kernel.piket[5];
            double off = t.IsColVis(false) ? t.dtColLeft.cDia / 2000.0 : 0;
            axes[4] = t.AXE.pGetCurrentH(t.AXE.x + off, false);
            axes[1] = t.AXE.pGetCurrentH(X - rq , false);
            double dr = 0;
            if (t.prFut != null)
                dr = t.prFut.GetDF() / 2000.0;

            double rp = Dia / 2000.0;
           
            // mvz is how far GetDF's half-size exceeds the project diameter's, or 0 without prFut;
            // it is negative when GetDF is smaller but nonzero. Example: Dia 300 gives rp 0.15,
            // and GetDF 500 gives dr 0.25, so mvz is 0.1.
            double mvz = dr > 0 ? (dr - rp) : 0;


            dr = Math.Max(rp, dr);

            // ht is the height at axes[1] above the right well's cDno. htz is TopZem less htr, and
            // it is passed as CreateBeam's htr. Example: H 102.0, cDno 99.5, dr 0.25 and TopZem
            // 105 give ht 2.5 and htz 2.5, which selects beam 9.
            double htmin = axes[1].H1.H;
            double htr = axes[1].H1.H + dr * 2;
            double ht = htmin - rcol.cDno;
            double htz = ez - htr;
            
            Beam beam= CreateBeam(ht, htz);
            if (beam == null) return null;

            // These points depend on the chosen beam. axes[0] lies one beam length (Len / 1000)
            // left of axes[1], and axes[3] lies a further 0.15 plus the beam height beyond it.
            // axes[2] lies 0.3 left of axes[1].
            axes[0] = t.AXE.pGetCurrentH(X - rq - beam.Len / 1000.0, false);
            double d = 0.15 + beam.H / 1000.0;
            axes[3] = t.AXE.pGetCurrentH(X - rq   - beam.Len / 1000.0 - d, false);
            axes[2] = t.AXE.pGetCurrentH(X - rq  - 0.3, false);

            // The shift comes after ht and htz were taken, so it moves the returned pikets but not
            // the beam choice.
            if (mvz != 0)
            {
                for (int i = 0; i < axes.Length; i++)
                {
                    axes[i].H1.H = axes[i].H1.H - mvz;
                }
            }


            return beam;

        }

        /// <summary>
        /// With htr up to 2, beams 5 down to 1 are chosen by rising ht up to 6.65, and a higher ht
        /// gives null. A larger htr uses a second table in which each row needs both a minimum htr
        /// and an ht band.
        /// </summary>
        public static Beam CreateBeam(double ht, double htr)
        {

            if (htr <= 2)
            {
                if (ht <= 1.95)
                {
                    return new Beam(5, 2500, 200, ht, 500); //5
                }
                if (ht > 1.95 & ht <= 2.95)
                {
                    return new Beam(4, 3500, 200, ht); //4
                }
                if (ht > 2.95 & ht <= 4.05)
                {
                    return new Beam(3, 5000, 300, ht); //3
                }
                if (ht > 4.05 & ht <= 5.15)
                {
                    return new Beam(2, 6000, 400, ht); //2
                }
                if (ht > 5.15 & ht <= 6.65)
                {
                    return new Beam(1, 7500, 400, ht); //1
                }
                return null;

            }
            // The lower bounds reduce to ht >= 2.05. Between rows, ht from 3 to 3.1, 4 to 4.1 or 5
            // to 5.15 gives null, as does too little htr (ht 3.5 with htr 2.5). Example: ht 3.6
            // with htr 3.2 gives Num 6, Len 4000, H 350.
            if (htr > 2 & ht <= 3 & ht >= 1.15 & ht >= 2.05)
            {
                return new Beam(9, 2500, 300, ht); //9
            }
            if (htr > 3 & ht <= 4 & ht > 2.05 & ht >= 3.1)
            {
                return new Beam(6, 4000, 350, ht); //6
            }
            if (htr > 4 & ht <= 5 & ht > 3.1 & ht >= 4.1)
            {
                return new Beam(6, 5500, 350, ht); //6
            }
            if (htr > 5 & ht <= 6 & ht >= 4.1 & ht >= 5.15)
            {
                return new Beam(6, 6500, 400, ht); //6
            }


            return null;
        } 
    }

}
    public partial class psm_connamds_F
    {

        [CommandMethod("PSM_SKVA_EDIT")]

        public void COMM_SKVA_EIDT()
        {

            // Every returned entity must be a block reference for the cast below.
            List<Entity> l = get_elems("BLOCK");

            MessageBox.Show(l.Count.ToString());

            Database db = HostApplicationServices.WorkingDatabase;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
            foreach (Entity blockEnt in l)
            {
                BlockReference e = (BlockReference)tr.GetObject(blockEnt.ObjectId, OpenMode.ForRead);
                DBObjectCollection dbc = new DBObjectCollection();
                Extents3d monk = e.GeometricExtents;
                // xcent is the middle of the block's X extents. It centres the narrow marker and
                // decides which side each wide hatch is trimmed toward.
                double xcent = monk.MinPoint.X + (monk.MaxPoint.X - monk.MinPoint.X) / 2;


                // Explode fills dbc with new entities that are not yet in the database and leaves
                // the block reference as it is.
                e.Explode(dbc);
                if (dbc != null)
                {

                    foreach (Entity ee in dbc)
                    {
                        if (ee is Line)
                        {
                            Extents3d mink = ee.GeometricExtents;
                            double ln = mink.MaxPoint.X - mink.MinPoint.X;
                            double y1 = (ee as Line).StartPoint.Y;
                            double y2 = (ee as Line).EndPoint.Y;
                            // Each horizontal line (ends within 0.001 in Y) gets a new line over
                            // the middle third of its X span, at Z 0. Example: X 0 to 9 gives 3 to
                            // 6.
                            if (Math.Abs(y1 - y2) < 0.001)
                            {
                                Line l1 = new Line(new Point3d(mink.MinPoint.X + ln / 3, y1, 0), new Point3d(mink.MaxPoint.X - ln / 3, y1, 0));
                                acad_Func.add_Ent(l1);
                            }

                        }
                        if (ee is Hatch)
                        {
                            // A failure on one hatch is swallowed, and the loop moves on.
                            try
                            {

                                Extents3d mink = ee.GeometricExtents;
                                double w = mink.MaxPoint.X - mink.MinPoint.X;

                                double xc = mink.MinPoint.X + w / 2;
                                double eps = 3;

                                // A hatch at most 3.01 wide gets a red rectangle, 0.5 wide and
                                // centred on xcent, over the hatch's height. The hatch is then
                                // added, given that rectangle as an External loop, and added again
                                // in colour 6.
                                if (w < 3.01)
                                {
                                    Polyline pl = new Polyline();

                                    // Each vertex is inserted at index 0, so the final order is
                                    // reversed, which leaves the closed rectangle unchanged.
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(xcent + 0.25, mink.MinPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(xcent + 0.25, mink.MaxPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(xcent - 0.25, mink.MaxPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(xcent - 0.25, mink.MinPoint.Y), 0, 0, 0);
                                    pl.Closed = true; pl.ColorIndex = 1;
                                    acad_Func.add_Ent(pl);

                                    ObjectId hatchId = acad_Func.add_Ent(ee);
                                    acad_Func.acadnet_Hath_LoopsObj_ByID(hatchId, pl, HatchLoopTypes.External);

                                    ObjectId hatchId2 = acad_Func.add_Ent(ee);
                                    acad_Func.SetColor_EntById(hatchId2, 6);
                                }
                                else
                                  if (xc > xcent)
                                {

                                    // A wider hatch right of xcent gets a rectangle from 0.5 left
                                    // of its edge to a third of its width inward. A hatch on the
                                    // left gets the mirror image. Example: a hatch from X 10 to 16
                                    // gives 9.5 to 12.
                                    Polyline pl = new Polyline();

                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(mink.MinPoint.X - 0.5, mink.MinPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(mink.MinPoint.X - 0.5, mink.MaxPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(mink.MinPoint.X + w / eps, mink.MaxPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(mink.MinPoint.X + w / eps, mink.MinPoint.Y), 0, 0, 0);
                                    pl.Closed = true;
                                    acad_Func.add_Ent(pl);
                                    ObjectId idfs = acad_Func.add_Ent(ee);
                                    acad_Func.acadnet_Hath_LoopsObj_ByID(idfs, pl, HatchLoopTypes.Polyline);
                                    acad_Func.add_Ent(ee);

                                }
                                else
                                {
                                    Polyline pl = new Polyline();

                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(mink.MaxPoint.X - w / eps, mink.MinPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(mink.MaxPoint.X - w / eps, mink.MaxPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(mink.MaxPoint.X + 0.5, mink.MaxPoint.Y), 0, 0, 0);
                                    pl.AddVertexAt(0, new Autodesk.AutoCAD.Geometry.Point2d(mink.MaxPoint.X + 0.5, mink.MinPoint.Y), 0, 0, 0);
                                    pl.Closed = true;
                                    acad_Func.add_Ent(pl);
                                    ObjectId idfs = acad_Func.add_Ent(ee);
                                    acad_Func.acadnet_Hath_LoopsObj_ByID(idfs, pl, HatchLoopTypes.Polyline);
                                    acad_Func.add_Ent(ee);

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
    /// Copies DWGs under the fixed root whose names end with the filter into a subfolder named
    /// after the filter. The source folder path is flattened into each new file name. Example:
    /// root\A\B\plan_x.dwg with filter x becomes root\x\_A_B___plan_x.dwg. An existing target file
    /// is never overwritten.
    /// </summary>
    [CommandMethod("PSM_FILE_ATTACH")]
        public void COMM_FILSE_SCAN_()
        {

            
            string mpath = @"I:\_ОБЪЕКТЫ\_Геодезия";

            string name = acad_Func.get_str("Укажите фильтр имени");
            // The list is taken before the target folder is created and can include files already
            // in it, hence the skip below.
            string[] dirs1 = Directory.GetFiles(mpath, "*" + name + ".dwg", SearchOption.AllDirectories);


            var acDoc = acadApp.DocumentManager.MdiActiveDocument;


            string tpath = mpath + "\\" + name + "\\";

            Directory.CreateDirectory(tpath);
            if (Directory.Exists(tpath))
            {


                foreach (string d1 in dirs1)
                {

                    string a = Path.GetDirectoryName(d1);

                    string n = Path.GetFileName(d1);
                    if (string.Equals(a + "\\", tpath, StringComparison.OrdinalIgnoreCase)) continue;

                    string l = a.Replace(mpath, "").Replace("\\", "_");
                    string dst_file = tpath + l +"___"+ n;
                    if (!File.Exists(dst_file)) File.Copy(d1, dst_file);
                }
            }
        }
    


    
        




        /// <summary>
        /// After a Yes and a non-blank name, this queues FILEDIA 0, then _OPEN and _CLOSE for each
        /// DWG, then FILEDIA 1. SendStringToExecute only queues text, so the files are opened after
        /// this command returns. FILEDIA 0 lets _OPEN take the quoted path from the command line
        /// instead of a dialog.
        /// </summary>
        [CommandMethod("PSM_FILE_SCAN")]
        public void COMM_FILSE_SCAN()
        {

            string mpath = acad_Func.get_str("Укажите корневую папку");

          
            string[] dirs = Directory.GetFiles(mpath, "*.dwg", SearchOption.AllDirectories);
            if (dirs.Length == 0) return;
            DialogResult dres = MessageBox.Show("Найдено " + dirs.Length + " DWG-файлов", "ПС Профиль", MessageBoxButtons.YesNo);
            if (dres == DialogResult.No) return;
            string fname = acad_Func.get_str("Имя файла сценария");
            if (fname.Trim()=="") return;
            var acDoc = acadApp.DocumentManager.MdiActiveDocument;
            acDoc.SendStringToExecute("FILEDIA 0 ",true,false,false);
            foreach (string d in dirs)
            {
              
                acDoc.SendStringToExecute("_OPEN \"" + d + "\" ",true,false,false);
                acDoc.SendStringToExecute("_CLOSE ",true, false, false);
            }
            acDoc.SendStringToExecute("FILEDIA 1 ", true, false, false);

        }
        public class LenData
        {
            public double x1, x2, sr;
            public LenData( double _x1,double _x2, double _sr)
            {
                x1 = _x1;
                x2 = _x2;
                sr = _sr;

            }
        }
        public class CELL_INFO
        {
            public string OrgID, NameProj;


            public Rectangle Rect;

            public string AutorName;

            public CELL_INFO()
            {

            }
        }


        /// <summary>
        /// Every argument that is a folder shares one counter. It grows once for each model-space
        /// block reference in the drawings processed.
        /// </summary>
        public void myMain(string[] args)
        {

            int RICountG = 0;

            foreach (string s in args)
            {
                if (File.Exists(s))
                    ProcessFile(s);
                else
                {
                    if (Directory.Exists(s))
                        ProcessDirectory_L2(s, ref RICountG);
                }

            }
            MessageBox.Show("обработано " + RICountG + " файлов");
        }

        public void ProcessFile(string s)
        {


        }


        // Process all files in the directory passed in, recurse on any directories 
        // that are found, and process the files they contain.
        public void ProcessDirectory_L2(string targetDirectory, ref int k)
        {
            // Only DWGs whose upper-cased path contains "ГЕОЛОГИЯ" are changed, and each is saved
            // over itself. Listing and recursion have separate try blocks, so subfolders are
            // walked even when a folder's files cannot be listed.
            try
            {
                // Process the list of files found in the directory.
                string[] fileEntries = Directory.GetFiles(targetDirectory);
                foreach (string fileName in fileEntries)
                {
                    string f1 = fileName.ToUpper();
                    bool bb = f1.IndexOf("ГЕОЛОГИЯ") != -1;

                    string ext = Path.GetExtension(f1);
                    if (ext.ToUpper() == ".DWG")
                    {
                        if (bb)
                        {
                            // The database starts with no default objects and no document, because
                            // ReadDwgFile supplies all content.
                            Database db = new Database(false, true);
                            try
                            {
                                db.ReadDwgFile(f1,FileShare.ReadWrite, false, null);

                                var trans1 = db.TransactionManager.StartTransaction();
                                try
                                {
                                    BlockTable bt = (BlockTable)trans1.GetObject(db.BlockTableId, OpenMode.ForWrite);
                                    BlockTableRecord btr = (BlockTableRecord)trans1.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
                                    // done stops a definition placed many times from being edited
                                    // again, while k still counts every reference.
                                    HashSet<ObjectId> done = new HashSet<ObjectId>();
                                    foreach (ObjectId oid in btr)
                                    {
                                        
                                        DBObject ent = trans1.GetObject(oid, OpenMode.ForWrite);
                                       
                                        if (ent is BlockReference)
                                        {
                                            
                                            BlockReference bR = ent as BlockReference;
                                            k++;
                                            var id = bR.BlockTableRecord;
                                            if (!done.Add(id)) continue;
                                            BlockTableRecord rec = (BlockTableRecord)trans1.GetObject(id, OpenMode.ForWrite);
                                            foreach (ObjectId b in rec)
                                            {
                                                DBObject ent2 = trans1.GetObject(b, OpenMode.ForWrite);
                                                if (ent2 is MText)
                                                {
                                                    MText mt = ent2 as MText;
                                                    string ttext = mt.Text.ToUpper();
                                                    // Upper-cased matching finds both phrases in any
                                                    // letter case. "Абс.отм." texts first move 20 units
                                                    // down. Every match then gets height 144, double
                                                    // width and colour 7, and every reference to the
                                                    // definition shows this.
                                                    if ((ttext.IndexOf("скв.".ToUpper()) != -1)||(ttext.IndexOf("Абс.отм.".ToUpper()) != -1))
                                                    {
                                                       if (ttext.IndexOf("Абс.отм.".ToUpper()) != -1)
                                                        mt.Location = new Autodesk.AutoCAD.Geometry.Point3d(mt.Location.X, mt.Location.Y - 20, 0);
                                                        mt.TextHeight = 144;
                                                        mt.Width = mt.Width * 2;
                                                        mt.ColorIndex = 7;
                                                    }
                                                }
                                                
                                           
                                            }

                                        }
                                    }
                                    trans1.Commit();
                                }
                                finally
                                {
                                    if (trans1!=null) trans1.Dispose();
                                }


                                // CloseInput(true) loads the rest of the file and releases it, so
                                // SaveAs can write to the same path, here in the DwgVersion.AC1014
                                // format.
                                db.CloseInput(true);

                                db.SaveAs(f1, DwgVersion.AC1014);


                            }
                            catch (System.Exception ex)
                            {
                                MessageBox.Show(ex.Message);
                            }
                            finally
                            {
                                db.Dispose();
                            }
                        }
                    }

                }

            }
            catch { }
            try
            {
                // Recurse into subdirectories of this directory.

                string[] subdirectoryEntries = Directory.GetDirectories(targetDirectory);
                foreach (string subdirectory in subdirectoryEntries)
                    ProcessDirectory_L2(subdirectory, ref k);

            }
            catch { }
         


        }






        public class ElemDel
        {
            public Entity e;
            public bool del;
            public ElemDel(Entity ent)
            {
                e = ent;
            }
        }



        /// <summary>
        /// Wraps isCanColodec so it can be passed where a predicate over Trassa is needed.
        /// </summary>
        private static bool di(psm_Kernel.Trassa x)
        {
            return x.isCanColodec();
        }

        public class posML
        {
            public Point3d p;
            public string txt;
            public ObjectId id;
            public posML(Point3d pnt, string txt,ObjectId _id)
            {
                this.txt = txt;
                p = pnt;
                id = _id;
            }
        }

        /// <summary>
        /// init must run before any KadastrData is built, since that constructor adds to ents;
        /// calling init again replaces both lists.
        /// </summary>
        public static class KadastrShema
        {
            public static List<KadastrData> fragments;
            public static List<Entity> ents;

            public static void init()
            {
                fragments=new List<KadastrData>();
                ents = new List<Entity>();
            }
        }

        public class KadastrData
        {
            private Polyline contur;
            private string Kadmun;
            /// <summary>
            /// The outline enters ents before its label, so each polyline precedes its text.
            /// </summary>
            public KadastrData(string num, Polyline pl)
            {
                this.Kadmun = num;
                this.contur = pl;
                KadastrShema.ents.Add(pl);

                Create_Text_Num();
            }
           
        
            public void Create_Text_Num()
            {

                // An empty number adds no label. "/" and ":" are not allowed in AutoCAD layer
                // names, so both become "_"; for example "12:34/5" gives layer "12_34_5". If
                // setting the layer throws, the text keeps its default layer. Any other failure
                // drops the label.
                if (Kadmun == "") return;
                try
                {
                    string s1 = Kadmun.Replace("/", "_");
                    s1 = s1.Replace(":", "_");
                    DBText DBText = new DBText();
                    DBText.TextString =Kadmun;
                    DBText.Height = 2.5;
                    DBText.ColorIndex = 192;
                    DBText.HorizontalMode = TextHorizontalMode.TextCenter;
                    DBText.VerticalMode = TextVerticalMode.TextVerticalMid;
                    
                    {
                        Extents3d mink = contur.GeometricExtents;
                        // This is the centre of the bounding box, so a concave outline can get its
                        // label outside itself.
                        Point3d cpcont = new Point3d(mink.MinPoint.X + (mink.MaxPoint.X - mink.MinPoint.X) / 2, mink.MinPoint.Y + (mink.MaxPoint.Y - mink.MinPoint.Y) / 2, 0);
                        try
                        {
                            DBText.Layer = s1;

                        }
                        catch { }
                        // With centred modes the alignment point places the text, and Position is
                        // given the same point.
                        DBText.AlignmentPoint = cpcont;
                        DBText.Position = cpcont;
                        KadastrShema.ents.Add(DBText);
                    }


                }
                catch { }
            }
        }

    }
