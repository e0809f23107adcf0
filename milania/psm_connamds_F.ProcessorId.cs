using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using milevo;
using milania;
using ReadXLS;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Color = Autodesk.AutoCAD.Colors.Color;

    public partial class psm_connamds_F
    {
#if PSM_REPEAT // repeated in psm_connamds_F.DrawingTools.cs, whose fuller copy is built
        [CommandMethod("PSM_METALL")]
        public void COMM_METALL()
        {
            List<Entity> ents = new List<Entity>();           

            acad_Func.get_Ents_criteria_type("LWPOLYLINE", ref ents);
            int s = (int)acad_Func.get_num("Шаг расчета средней глубины, 2,4,8,...");


            Entity L1 = null;
            Entity L2 = null;
            foreach (Entity ent in ents)
            {
                // Colour 1 marks the outline read as L1, and any other colour is L2. With more
                // than two polylines, the last one of each kind wins.
                if (ent.ColorIndex == 1) L1 = ent;
                else L2 = ent;
            }

            if (L1 == null || L2 == null)
            {
                return;
            }

            // Sampling lines run from the top of the red outline down to the bottom of the other
            // one. The x range is only where both outlines overlap.
            double yMax = L1.GeometricExtents.MaxPoint.Y;
            double yMin = L2.GeometricExtents.MinPoint.Y;
            double xMin = Math.Max(L2.GeometricExtents.MinPoint.X, L1.GeometricExtents.MinPoint.X);
            double xMax = Math.Min(L2.GeometricExtents.MaxPoint.X, L1.GeometricExtents.MaxPoint.X);
            double hlog = 0.25; // чтение метал с шагом 0.25 м 
            List<double> hmet = new List<double>();

            for (double dx = xMin; dx < xMax; dx += hlog)
            {
                Line ln = new Line(new Point3d(dx, yMin, 0), new Point3d(dx, yMax, 0));
                Point3d p1 = new Point3d(0, 0, 0);
                Point3d p2 = new Point3d(0, 0, 0);
                // A sample is stored only when the line crosses both outlines, as L1's y minus
                // L2's y.
                if (acad_Func.cross_ent_pnt(ln, L1, ref p2) && acad_Func.cross_ent_pnt(ln, L2, ref p1))
                    hmet.Add(p2.Y - p1.Y);
            }

            double sred = 0;
            double met = 0;
            double x = xMin;
            int step = 0;
            // Number of 0.25 samples per average. For example, s = 2 gives 8 samples. Leftover
            // samples at the end that do not fill a whole group get no label.
            int stepmax = (int)(s / hlog);

            for (int i = 0; i < hmet.Count; i++)
            {
                met += hmet[i];
                step++;
                x += hlog;
                if (step == stepmax)
                {
                    step = 0;
                    // For example, 8 samples totalling 20 give an average depth of 2.5.
                    sred = met / stepmax;
                    Point3d p1 = new Point3d(0, 0, 0);
                    Point3d p2 = new Point3d(0, 0, 0);


                    Line ln = new Line(new Point3d(x, yMin, 0), new Point3d(x, yMax, 0));
                    acad_Func.cross_ent_pnt(ln, L1, ref p1);
                    acad_Func.cross_ent_pnt(ln, L2, ref p2);
                    Line ln2 = new Line(p2, p1);
                    acad_Func.add_Ent(ln2);
                    DBText txt = new DBText();
                    // The label sits s units left of the marker, at the height of L2's crossing.
                    txt.Position = new Point3d(x - s, p2.Y, 0);
                    txt.TextString = Math.Round(sred, 2).ToString();
                    txt.Height = 0.25;
                    // Averages above 3 are drawn in colour 7, the rest in 30.
                    txt.ColorIndex = (sred > 3) ? 7 : 30;
                    acad_Func.add_Ent(txt);
                    met = 0;
                }
            }
        }
#endif

        [CommandMethod("PSM_TEST_10")]
        public void COMM_TEST_SEND()
        {
            mgdlc pm = new mgdlc();
            string psid = pm.Gener_ID("Win32_Processor", "ProcessorId");
            // Substring throws if the id is shorter than 10 characters.
            string crp = psid.Substring(0, 10);
            MessageBox.Show(crp);
        }

#if PSM_REPEAT // repeated in psm_connamds_F.DrawingTools.cs, whose fuller copy is built
        [CommandMethod("PSM_FROM_IMAGE")]
        public void PMS_ADD_FROM_IMAGE()
        {
            OpenFileDialog open = new OpenFileDialog();
            if (open.ShowDialog() != DialogResult.OK) return;

            int psize = 40;

            // The extension is upper-cased, so only JPG and BMP are accepted, in any letter case.
            string ext = Path.GetExtension(open.FileName).ToUpper();
            // моглл прочесть тольок битматы и жжпг


            if (ext == ".JPG" || ext == ".BMP")

            {
                try
                {
                    Bitmap dmp = new Bitmap(open.FileName);
                    List<Entity> ents = new List<Entity>();

                    for (int i = 0; i < dmp.Size.Width; i++)
                        for (int ii = 0; ii < dmp.Size.Height; ii++)
                        {
                            var pix = dmp.GetPixel(i, ii);

                            // A pixel is drawn only when it is darker than 240 in red and green
                            // and below 255 in blue. This drops a near-white background.
                            if (pix.R < 240 && pix.G < 240 && pix.B < 255)
                            {
                                double x = i;
                                // Image rows count downward and drawing y counts upward, so rows
                                // are flipped. The top row gets y equal to the image height.
                                double y = dmp.Size.Height - ii;
                                Point3d p = new Point3d(x, y, 0);
                                // A zero-length line acts as a single coloured dot for the pixel.
                                Line l = new Line(p, p);
                                l.Color = Autodesk.AutoCAD.Colors.Color.FromRgb(pix.R, pix.G, pix.B);
                                l.LineWeight = LineWeight.LineWeight025;
                                ents.Add(l);
                            }



                        }

                    // Scale that makes the block 40 units wide. For example, an 800 pixel wide
                    // image gives 0.05.
                    double r3 = psize / (double)dmp.Size.Width;


                    CREATE_BLOCK_ELEMENTS(ref ents, "pridefen", new Point3d(0, 0, 0), r3);
                }
                catch (System.Exception ex)
                {

                    MessageBox.Show(ex.Message);
                }



            }


        }

        [CommandMethod("PSM_IMPORT_NETWORK")]
        public void PMS_IMPORT_NETWORK()
        {
            var mm = new FSpb_Convert();
            mm.Show();
        }

        [CommandMethod("PSM_ZIP")]
        public void COMPRESS_PROPJECT()
        {

            psm_zip.Compress_TRGS(obmevel.psm_knl.psm_Global.psm_Vars.Treangles, obmevel.psm_knl.psm_Global.psm_Vars.pridefenPiketsAll, false, 14);

        }

        [CommandMethod("PSM_ENT_TO_LAYER")]
        public void PSM_ENT_LAEYR_RENAME()
        {
            // Repeats pairs of picks until a pick is cancelled or has the wrong type.
            do { } while (L_RENAME());

        }
        public bool L_RENAME()
        {
            Entity ent1 = null;
            bool VL1;




            acad_Func.get_ent("Укажите текст", out VL1, out ent1);
            if (!VL1) return false;
            if (!(ent1 is DBText)) return false;


            Entity ent2 = null;
            bool VL2;

            acad_Func.get_ent("Укажите текст", out VL2, out ent2);
            if (!VL2) return false;
            if (!(ent2 is Polyline)) return false;


            // The polyline takes the layer of the picked text.
            acad_Func.SetLayer_ent(ent2.ObjectId, ent1.Layer);

            return true;

        }

        [CommandMethod("PSM_PL_SIG")]
        public void acad_comm_pl_sig()
        {

            double step = 1;
            step = acad_Func.get_num("щаг дробления: ");
            // A zero step is replaced by 1, so the division below and the point count stay finite.
            if (step == 0) step = 1;

            Entity ent; bool W;
            acad_Func.get_ent("Выберите элемент чертежа", out W, out ent);
            if (!W) return;

            try
            {
                Polyline pl = ent as Polyline;

                double Length = pl.Length;

                // Whole steps that fit in the length. For example, length 10.5 and step 2 give
                // points at 2, 4, 6, 8 and 10, then the last vertex.
                int s = (int)(pl.Length / step);
                double l = 0.0;
                Polyline pl1 = new Polyline();
                pl1.AddVertexAt(0, pl.GetPoint2dAt(0), 0, 0, 0);

                for (int i = 0; i < s; i++)
                {
                    l = l + step;
                    Point3d p = pl.GetPointAtDist(l);
                    // Each point goes in at index 0, so the new polyline runs backwards: original
                    // end first, original start last.
                    pl1.AddVertexAt(0, new Point2d(p.X, p.Y), 0, 0, 0);

                }

                pl1.AddVertexAt(0, pl.GetPoint2dAt(pl.NumberOfVertices - 1), 0, 0, 0);


                acad_Func.add_Ent(pl1);
            }
            catch
            {
                MessageBox.Show("Ошибка 704: Неверный тип элемента");
            }


        }

        [CommandMethod("PSM_ARC_TO_PL")]
        public void acad_comm_join()
        {

            Entity entDuct; bool W;
            acad_Func.get_ent("Выберите элемент чертежа", out W, out entDuct);
            if (!W) return;

            List<Entity> ents = new List<Entity>();
            acad_Func.get_Ents_criteria(entDuct.Layer, ref ents, false);

            foreach (Entity ent in ents)
            {
                if (ent is Arc)
                {
                    Polyline pl = ARC_TO_POLY(ent.ObjectId);
                    if (pl != null) acad_Func.add_Ent(pl);
                }
            }




        }

        public Polyline ARC_TO_POLY(ObjectId id)
        {
            Polyline NewPoly = new Polyline();

            using (Curve cur = id.Open(OpenMode.ForRead) as Curve)
            {

                // The bulge on the first vertex shapes the segment to the second vertex, so the
                // arc's sweep sits on the start point and the end vertex keeps 0.
                NewPoly.AddVertexAt(0, ToPoint2d(cur.StartPoint), BulgeFromArc(cur, false), 0, 0);
                NewPoly.AddVertexAt(1, ToPoint2d(cur.EndPoint), 0, 0, 0);


            }

            if (NewPoly.NumberOfVertices == 0) return null;
            return NewPoly;

        }


        public static Point2d ToPoint2d(Point3d p)
        {
            return new Point2d(p.X, p.Y);

        }
        private static double BulgeFromArc(Curve c, bool clockwise)
        {

            double bulge = 0.0;


            Arc arc = c as Arc;

            if (arc == null) return bulge;


            // When the start angle exceeds the end angle the arc passes through zero, so 2π is
            // taken off the start to keep the sweep positive. For example, start 3π/2 and end π/2
            // give a sweep of π and a bulge of tan(π/4) = 1, a half circle.
            double startAngle = (arc.StartAngle > arc.EndAngle) ? (arc.StartAngle - 2.0 * Math.PI) : arc.StartAngle;

            bulge = Math.Tan((arc.EndAngle - startAngle) / 4.0);

            if (clockwise)
                bulge *= -1.0;

            return bulge;

        }

        [CommandMethod("PSM_AREA_SUM_COLOR")]
        public void acad_comm_list_area()
        {
            HashSet<Color> cls = new HashSet<Color>();
            List<Entity> ents1 = GET_LIST_ENTS(ref cls);
            double[] areas = new double[cls.Count];
            Document areaDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

            foreach (Entity ent in ents1)
            {

                int count = -1;
                int i = 0;
                Color entColor = ent.Color;
                if (ent.ColorIndex == 192)
                {
                    LayerTableRecord cL = GetLayerByName(ent.Layer, areaDoc.Database, areaDoc);
                    if (cL != null) entColor = cL.Color;
                }

                // Areas are indexed by each colour's place in the set. The same unchanged set is
                // enumerated again below, so index DX matches the colour it labels.
                foreach (Color cl in cls)
                {
                    if (cl == entColor)
                    {
                        count = i;
                        break;

                    }
                    i++;
                }

                // An area is added only when the entity's colour, or its layer's colour for index
                // 192, equals a colour in the set.
                if (count != -1) areas[count] += ((ent as Polyline) as Curve).Area;
            }


            Point3d p0 = new Point3d(0, 0, 0);
            acad_Func.get_pnt("Укажите точку", ref p0);

            int DX = 0;
            double RX = 2.5;
            foreach (Color cl in cls)
            {
                DBText dBText = new DBText();
                // Rows step down by the text height of 2.5, starting 0.8 below the picked point.
                dBText.Position = new Point3d(p0.X, p0.Y - (DX * RX) - 0.8, 0);
                dBText.Color = cl;
                dBText.Height = RX;
                // Rounds to a whole number padded to at least three digits. For example, 42.6
                // becomes "043".
                dBText.TextString = string.Format("{0:000}", areas[DX]);
                acad_Func.add_Ent(dBText);
                DX++;
            }

        }







        public LayerTableRecord GetLayerByName(string name, Database db, Document doc)
        {

            // Returns null with no document or when the layer does not exist.
            if (doc == null) return null;
            LayerTableRecord ltr = null;
            using (DocumentLock dl = doc.LockDocument())
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    LayerTable lt = (LayerTable)tr.GetObject(db.LayerTableId, OpenMode.ForWrite);


                    if (lt.Has(name))
                    {
                        DBObject obj = tr.GetObject(lt[name], OpenMode.ForRead);


                        LayerTableRecord ltr1 = (LayerTableRecord)tr.GetObject(obj.Id, OpenMode.ForWrite);
                        ltr1.UpgradeOpen();
                        ltr = ltr1;
                    }
                    tr.Commit();
                }
            }
            return ltr;
        }

        public List<Entity> GET_LIST_ENTS(ref HashSet<Color> cls)
        {
            Document acadDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (acadDoc == null) return null;
            Database db = acadDoc.Database;
            List<Entity> Ents = new List<Entity>();

            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockTable bt = (BlockTable)tr.GetObject(db.BlockTableId, OpenMode.ForRead, false, true);
                BlockTableRecord btr = (BlockTableRecord)tr.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false, true);



                var bltr = btr.GetEnumerator();
                bltr.Reset();


                while (bltr.MoveNext())
                {


                    Entity ent = tr.GetObject(bltr.Current, OpenMode.ForRead) as Entity;

                    if (ent is Polyline)
                    {
                        // Polylines with colour index 192 take their layer's colour into the set
                        // instead of their own.
                        if (ent.ColorIndex == 192)
                        {

                            LayerTableRecord cL = GetLayerByName(ent.Layer, db, acadDoc);
                            if (cL != null) cls.Add(cL.Color);
                        }
                        else
                        {
                            cls.Add(ent.Color);
                        }


                        Ents.Add(ent);
                    }


                }



            }
            return Ents;
        }

        [CommandMethod("PSM_SBORKA")]
        public void acad_comm_sborka()
        {
        }

        [CommandMethod("PSM_POLY_OBJ")]
        public void COMM_ADD_OBJ_POLY()
        {
            List<Entity> polylines = get_user_ents("Укажите полилинию");
            if (polylines == null) return;

            Entity Block; bool W;
            acad_Func.get_ent("Укажите элемент", out W, out Block);
            if (!W) return;
            if (Block == null) return;
            if (!(Block is BlockReference)) return;

            List<Entity> BlocksAdds = new List<Entity>();

            if (polylines.Count == 0) return;
            if (!(polylines[0] is Polyline)) return;

            double StaPos_Blocs = acad_Func.get_num("Стартовая длина");
            double Int_Blocs = acad_Func.get_num("Интервал");
            if (Int_Blocs == 0) return;

            foreach (Polyline pl in polylines.OfType<Polyline>())
            {
                double x = StaPos_Blocs;
                // Copies go at start, start plus interval, and so on. GetPointAtDist throws past
                // the end of the polyline, which ends the loop. For example, length 10, start 1
                // and interval 3 give 1, 4, 7 and 10.
                while (true)
                {
                    try
                    {
                        Point3d p = pl.GetPointAtDist(x);
                        Entity ents = (Entity)Block.Clone();
                        (ents as BlockReference).Position = p;
                        BlocksAdds.Add(ents);
                        x += Int_Blocs;

                    }
                    catch
                    {
                        break;
                    }



                }

            }
            acad_Func.add_Ents(BlocksAdds, false);

        }

        [CommandMethod("PSM_WEED")]
        public void acad_comm_weed_poly()
        {
            double dist = acad_Func.get_num("Укажите дистанцию прореживания вершин полилинии");
            if (dist <= 0) return;

            List<Entity> polylines = get_user_ents("Выберите полилинию");
            if (polylines == null) return;

            if (!(polylines[0] is Polyline)) return;

            List<Entity> NewPolylines = new List<Entity>();
            List<ObjectId> ObjOld_Delete = new List<ObjectId>();

            foreach (Entity ent in polylines)
            {
                List<Point2d> new_pnts = new List<Point2d>();

                Polyline pl = ent as Polyline;
                if (pl == null) continue;
                ObjOld_Delete.Add(pl.ObjectId);
                
                new_pnts.Add(pl.GetPoint2dAt(0));

                for (int i = 0; i < pl.NumberOfVertices - 1; i++)
                {
                    Point3d p1 = pl.GetPoint3dAt(i);
                    double leng = 0;
                    Point3d p2 = p1;
                    bool reached = true;

                    // Walks forward from vertex i until the measured length reaches dist, and
                    // keeps the vertex where it stopped. Running off the end keeps nothing.
                    do
                    {
                        i++;
                        if (i > (pl.NumberOfVertices - 1))
                        {
                            reached = false;
                            break;
                        }
                        p2 = pl.GetPoint3dAt(i);
                        leng = pl.GetDistAtPoint(p2) - pl.GetDistAtPoint(p1);
                    }
                    while (leng < dist);

                    if (reached && i < pl.NumberOfVertices - 1) new_pnts.Add(new Point2d(p2.X, p2.Y));
                    i--;
                }
                // The last vertex is always kept, so the thinned line ends where the original did.
                new_pnts.Add(pl.GetPoint2dAt(pl.NumberOfVertices - 1));

                Polyline p3 = new Polyline();
                // Thinned results are drawn red.
                p3.ColorIndex = 1;

                for (int i = 0; i < new_pnts.Count; i++)
                {
                    p3.AddVertexAt(i, new_pnts[i], 0, 0, 0);
                }

                NewPolylines.Add(p3);
            }


            // The new polylines are added before the originals are deleted, so an exception while
            // adding leaves the originals in place.
            acad_Func.add_Ents(NewPolylines, true);
            acad_Func.delete_EntByList(ObjOld_Delete);



        }

        [CommandMethod("PSM_BLK_EXPLODE_ATRRIB")]
        public void COMM_EXPLODE_ATTR()
        {
            bool VL;
            Entity BLK;
            acad_Func.get_ent("Укажите вставку блока", out VL, out BLK);
            if (!VL) return;
            if (!(BLK is BlockReference)) return;


            BlockReference blkRes = BLK as BlockReference;
            AttributeCollection attCol = blkRes.AttributeCollection;

            if (attCol == null) return;
            List<Entity> att = new List<Entity>();

            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                // Attribute ids are opened inside a transaction to read their text and placement.
                foreach (ObjectId id in attCol)
                {
                    var obj = tr.GetObject(id, OpenMode.ForRead);

                    var attRef = obj as AttributeReference;
                    // Text, position, height, style and rotation are copied. The block reference
                    // itself stays in the drawing.
                    DBText txt = new DBText();
                    txt.TextString = attRef.TextString;
                    txt.Position = attRef.Position;
                    txt.Height = attRef.Height;
                    txt.TextStyleId = attRef.TextStyleId;
                    txt.Rotation = attRef.Rotation;
                    att.Add(txt);
                }
                tr.Commit();
            }
            acad_Func.add_Ents(att, false);
          
        }
#endif
    }
