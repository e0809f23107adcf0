/*
 * AutoCAD commands that build or rework drawing geometry. They prompt through the acad_Func
 * helpers (aliased com), read picked or collected entities, make new lines, polylines, texts or
 * block copies in memory, and hand them to com.add_Ent or com.add_Ents to be placed. The area
 * command relies on GET_LIST_ENTS and GetLayerByName to gather model-space polylines and resolve
 * their colors, and the arc command relies on ARC_TO_POLY and BulgeFromArc. A few commands only
 * pass project data held in psm_Vars to other classes or to a file. Several commands catch errors
 * silently, so they can end with no output and no message.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using milevo;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.ApplicationServices;
using com = milevo.acad_Func;
using Color = Autodesk.AutoCAD.Colors.Color;
using Application = Autodesk.AutoCAD.ApplicationServices.Core.Application;
using System.Windows.Threading;

public partial class psm_connamds_F
{
    /// <summary>
    /// Печать отметок по сетке метлла
    /// </summary>
    [CommandMethod("PSM_METALL")]
    public void COMM_METALL()
    {
        List<Entity> ents = new List<Entity>();
        // Every returned LWPOLYLINE is sorted into one of the two borders below. When there are
        // more than two, the last red one (color index 1) and the last non-red one in list order
        // are used.
        com.get_Ents_criteria_type("LWPOLYLINE", ref ents);
        // The answer is truncated to an integer, so 2.5 becomes 2. It sets how many X units each
        // printed average covers.
        int map_scale = (int)com.get_num("Шаг расчета средней глубины, 2,4,8,...");
        Entity top_border = null;
        Entity botom_border = null;
        foreach (Entity ent in ents)
        {
            if (ent.ColorIndex == 1)
            {
                top_border = ent;
            }
            else
            {
                botom_border = ent;
            }
        }
        // Both borders are required; without a red polyline and one other polyline the command
        // ends with nothing drawn.
        if (top_border == null || botom_border == null)
        {
            return;
        }
        // The vertical probe lines run from the lowest point of the bottom border to the highest
        // point of the top border, so they span both.
        var maxpY = top_border.GeometricExtents.MaxPoint.Y;
        var minpY = botom_border.GeometricExtents.MinPoint.Y;
        // Despite their names, maxpX and minpX are the start and end of the X range covered by
        // both borders: the larger of the two left edges and the smaller of the two right edges.
        var maxpX = Math.Max(botom_border.GeometricExtents.MinPoint.X, top_border.GeometricExtents.MinPoint.X);
        var minpX = Math.Min(botom_border.GeometricExtents.MaxPoint.X, top_border.GeometricExtents.MaxPoint.X);
        var step= 0.25;
        List<double> lens = new List<double>();

        var x = maxpX;
        // A vertical line is sampled every 0.25 units across the shared range. pnt_botom receives
        // the crossing with the red top border and pnt_top the crossing with the bottom border, so
        // each stored length is top Y minus bottom Y. An X where either crossing is not found adds
        // no sample.
        while (x < minpX)
        {
            Line ln = new Line(new Point3d(x, minpY, 0), new Point3d(x, maxpY, 0));
            Point3d pnt_top = new Point3d(0, 0, 0);
            Point3d pnt_botom = new Point3d(0, 0, 0);

            if (com.cross_ent_pnt(ln, top_border, ref pnt_botom))
            {
                if (com.cross_ent_pnt(ln, botom_border, ref pnt_top))
                {
                    lens.Add(pnt_botom.Y - pnt_top.Y);
                }
            }
            x += step;
        }
        List<LenData> res_lenths = new List<LenData>();
        double curr_data = 0;
        double sum = 0;
        double pos_start = maxpX;
        int counter = 0;
        // This is the number of samples per printed value. With a scale of 2 and a step of 0.25 it
        // is 8, so each label is the mean of 8 consecutive lengths. A scale below 0.25 gives 0,
        // the counter never matches, and nothing is printed. Samples left over after the last full
        // group are also not printed.
        int map_scale_step = (int)(map_scale/step);
        for (int i=0;i<lens.Count; i+=1)
        {
            sum += lens[i];
            counter += 1;
            pos_start += step;
            if (counter == map_scale_step)
            {
                counter = 0;
                curr_data = sum / map_scale_step;

                //создадим вертикальную отметку и вспомогательную линию
                Point3d pnt_top = new Point3d(0, 0, 0);
                Point3d pnt_botom = new Point3d(0, 0, 0);

                // The crossings are recomputed at the group's end position, and the helper line is
                // drawn between them.
                Line ln = new Line(new Point3d(pos_start, minpY, 0), new Point3d(pos_start, maxpY, 0));

                com.cross_ent_pnt(ln, top_border, ref pnt_botom);
                com.cross_ent_pnt(ln, botom_border, ref pnt_top);


                Line txt_line = new Line(pnt_top, pnt_botom);
                com.add_Ent(txt_line);


                DBText txt = new DBText();
                // The text sits one scale length to the left of the line, near the start of the
                // averaged group, at the bottom crossing's Y. Averages above 3 get color 7 and all
                // others get color 30.
                txt.Position =  new Point3d(pos_start-map_scale,pnt_top.Y,0);
                txt.TextString = Math.Round(curr_data, 2).ToString();
                txt.Height = 0.25;
                txt.ColorIndex = curr_data > 3 ? 7: 30;
                com.add_Ent(txt);

                sum = 0;
            }
        }

    }

    [CommandMethod("PSM_FROM_IMAGE")]
    public void PMS_ADD_FROM_IMAGE()
    {

        OpenFileDialog openFileDialog = new OpenFileDialog();
        if (openFileDialog.ShowDialog() != DialogResult.OK)
        {
            return;
        }

        int ism_meter=40;
        string ext = System.IO.Path.GetExtension(openFileDialog.FileName).ToUpper();
        // Only .jpg and .bmp files are read. The extension is upper-cased, so letter case does not
        // matter; any other file ends the command with nothing drawn.
        if (ext == ".JPG" || ext == ".BMP")
        {
            // Errors while loading or converting the image are caught and ignored, so the command
            // then ends without a message.
            try
            {
                System.Drawing.Bitmap bitmap = new Bitmap(openFileDialog.FileName);
                List<Entity> lines = new List<Entity>();
                var d1 = ism_meter / bitmap.Size.Width;
                // Each pixel dark enough (red and green below 240, blue below 255) becomes a
                // zero-length line at one unit per pixel, colored like the pixel. Y is the height
                // minus the row because image rows count downward; this keeps the picture upright.
                for (int i=0;i< bitmap.Size.Width;i++)
                {
                    for (int j=0;j<bitmap.Size.Height;j++)
                    {
                        var pixpl= bitmap.GetPixel(i, j);
                        if(pixpl.R<240 && pixpl.G<240 && pixpl.B<255)
                        {
                            var X = (double)i;
                            var Y = bitmap.Size.Height - j;
                            Point3d pnt = new Point3d(X, Y, 0);
                            Line line = new Line(pnt,pnt);
                            line.Color= Color.FromRgb(pixpl.R, pixpl.G, pixpl.B);
                            line.LineWeight = LineWeight.LineWeight025;
                            lines.Add(line);
                        }
                    }
                }
                // The scale maps the image width to 40 drawing units; for example, an 800 pixel
                // wide image gives 0.05. The lines are passed to CREATE_BLOCK_ELEMNTS with the
                // name "pridefen", the origin and this scale.
                double scale = (double)ism_meter / (double)bitmap.Size.Width;
                this.CREATE_BLOCK_ELEMNTS(ref lines, "pridefen", new Autodesk.AutoCAD.Geometry.Point3d(0,0, 0), scale);
            }
            catch
            {

            }
        }


    }

    [CommandMethod("PSM_IMPORT_NETWORK")]
    public void PMS_IMPORT_NETWORK()
    {
        ReadXLS.FSpb_Convert fSpb_Convert = new ReadXLS.FSpb_Convert();
        fSpb_Convert.Show();
    }

    [CommandMethod("PSM_ZIP")]
    public void COMPRESS_PROPJECT()
    {
        // Both psm_zip routines receive the same shared triangle and picket collections held in
        // psm_Vars, one after the other.
        milania.psm_zip.Compress_TRGS(obmevel.psm_knl.psm_Global.psm_Vars.Treangles, obmevel.psm_knl.psm_Global.psm_Vars.pridefenPiketsAll, false, 14);
        milania.psm_zip.Compress_TRGS_BIN(obmevel.psm_knl.psm_Global.psm_Vars.Treangles, obmevel.psm_knl.psm_Global.psm_Vars.pridefenPiketsAll, false);
    }

    [CommandMethod("PSM_TO_SERVER")]
    public void TO_SERVER()
    {
        // The output path is fixed, and FileMode.Create overwrites any existing file there.
        string fn = @"C:\WORK\BIN.PSL";
        // Only a null trasse list is checked here. An empty list, or a first trasse with no Trubs,
        // throws inside the try and the error is swallowed.
        if (obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses == null)
        {
            return;
        }
        try
        {
            System.Runtime.Serialization.Formatters.Binary.BinaryFormatter formatter = new System.Runtime.Serialization.Formatters.Binary.BinaryFormatter();
            using (var fs = new System.IO.FileStream(fn, System.IO.FileMode.Create))
            {
                // Only the first Trubs element of the first trasse is written. BinaryFormatter
                // requires its type to be serializable; otherwise the write fails and the error is
                // swallowed.
                var tr = obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses[0];
                formatter.Serialize(fs, tr.Trubs[0]);
            }
        }
        catch
        {

        }

    }
    [CommandMethod("PSM_ENT_TO_LAYER")]
    public void PSM_ENT_LAEYR_RENAME()
    {
        // L_RENAME is repeated until it returns false, that is, until a pick is cancelled or an
        // entity of the wrong type is picked.
        do
        {

        }
        while (L_RENAME());
    }

    /// <summary>
    /// Picks a DBText and then a Polyline, and moves the polyline onto the text's layer through
    /// com.SetLayer_ent. Both prompts show the same text. Returns true only when both picks succeed
    /// with the right types, which keeps the calling loop running.
    /// </summary>
    public bool L_RENAME()
    {
        Entity ent_s = null;
        bool stat;
        com.get_ent("Укажите текст",out stat,out ent_s);
        if (!stat)
        {
            return false;
        }
        if (!(ent_s is DBText))
        {
            return false;
        }

        Entity ent_p = null;
        com.get_ent("Укажите текст", out stat, out ent_p);
        if (!stat)
        {
            return false;
        }
        if (!(ent_p is Polyline))
        {
            return false;
        }

        com.SetLayer_ent(ent_p.ObjectId, ent_s.Layer);

        return true;

    }

    /// <summary>
    /// Proceed Poly SIG
    /// </summary>
    [CommandMethod("PSM_PL_SIG")]
    public void acad_comm_pl_sig()
    {
        double step = 1;
        step = com.get_num("щаг дробления: ");
        // A zero step is replaced by 1 so the length is never divided by zero below.
        if(step==0)
        {
            step = 1;
        }
        Entity ent_user = null;
        bool status;
        com.get_ent("Выберите элемент чертежа", out status, out ent_user);
        if (!status)
        {
            return;
        }
        try
        {
            // If the pick is not a polyline, pl is null. The resulting exception is caught below
            // and shows error 704.
            Polyline pl = ent_user as Polyline;
            var len = pl.Length;
            // This is the number of interior sample points. For example, a length of 10.5 with
            // step 2 gives 5 points at 2, 4, 6, 8 and 10; with the start and end vertices that
            // makes 7 in all. When the length is an exact multiple of the step, the last sample
            // lands on the end vertex.
            int compositions = (int)(pl.Length / step);
            Double pos = 0;
            Polyline pl_dst = new Polyline();
            // Every vertex is inserted at index 0, so the new polyline runs in reverse: the
            // original end point becomes its first vertex and the start point its last. All bulges
            // are 0, so arcs become chords between samples.
            pl_dst.AddVertexAt(0, pl.GetPoint2dAt(0), 0, 0, 0);
            for (int i=0;i< compositions; i++)
            {
                pos = pos + step;
                var pnt3d =pl.GetPointAtDist(pos);
                pl_dst.AddVertexAt(0, new Point2d(pnt3d.X,pnt3d.Y), 0, 0, 0);
            }
            pl_dst.AddVertexAt(0, pl.GetPoint2dAt(pl.NumberOfVertices- 1), 0, 0, 0);
            com.add_Ent(pl_dst);
        }
        catch
        {
            MessageBox.Show("Ошибка 704: Неверный тип элемента");
            
        }
    }
    [CommandMethod("PSM_ARC_TO_PL")]
    public void acad_comm_join()
    {
        Entity ent = null;
        bool s;
        com.get_ent("Выберите элемент чертежа", out s, out ent);
        if (!s)
        {
            return;
        }

        List<Entity> ents = new List<Entity>();
        // Every entity on the picked entity's layer is scanned, not only the picked one. Each Arc
        // among them gets a polyline copy added, and the arcs themselves stay in place.
        com.get_Ents_criteria(ent.Layer,ref ents,false);
        foreach(Entity t in ents)
        {
            if (t is Arc)
            {
                Polyline pol = ARC_TO_POLY(t.ObjectId);
                if (pol != null)
                {
                    com.add_Ent(pol);
                }
            }

        }
    }

    /// <summary>
    /// Builds a two-vertex polyline from the curve's start to its end. The first vertex carries the
    /// arc's bulge, so the segment follows the arc. The curve is opened directly by id, without a
    /// transaction, and is closed when the using block disposes it.
    /// </summary>
    public Polyline ARC_TO_POLY(ObjectId id)
    {
        Polyline outPolyline = new Polyline();
        using (Curve c = id.Open(OpenMode.ForRead) as Curve)
        {
            outPolyline.AddVertexAt(0, ToPoint2d(c.StartPoint), BulgeFromArc(c, false), 0.0, 0.0);
            outPolyline.AddVertexAt(
                1,
                ToPoint2d(c.EndPoint),0.0, 0.0, 0.0);
        }

        if (outPolyline.NumberOfVertices == 0)
            return null;
        return outPolyline;
    }

    public static Point2d ToPoint2d(Point3d p)
    {
        return new Point2d(p.X, p.Y);
    }

    /// <summary>
    /// The bulge is the tangent of a quarter of the swept angle, and 8·atan(1) is 2π. When an arc
    /// crosses angle zero, its start is shifted down a full turn so the sweep stays positive.
    /// Example: start 3π/2 and end π/2 give a start of −π/2, a sweep of π and a bulge of tan(π/4) =
    /// 1, a half circle. Non-arc curves get 0, a straight segment.
    /// </summary>
    private static double BulgeFromArc(Curve c, bool clockwise)
    {
        double bulge = 0.0; // default for a line
        Arc a = c as Arc;
        if (a == null) return bulge; // no further processing
        double startAngle = a.StartAngle > a.EndAngle
          ? a.StartAngle - 8.0 * Math.Atan(1.0)
          : a.StartAngle;
        bulge = Math.Tan((a.EndAngle - startAngle) / 4.0);
        if (clockwise) bulge = -bulge;
        return bulge;
    }

    [CommandMethod("PSM_AREA_SUM_COLOR")]
    public void acad_comm_list_area()
    {
        // Each color's position in the set's enumeration is its slot in sq. The same order is used
        // again when printing, which works because the set is not changed in between.
        HashSet<Color> colors = new HashSet<Color>();
        var ents= GET_LIST_ENTS(ref colors);
        double[] sq = new double[colors.Count];
        foreach (var en in ents)
        {
            int ind_finded = -1;
            int i = 0;
            Color en_color = en.Color;
            if (en.ColorIndex == 192)
            {
                var en_doc = Application.DocumentManager.MdiActiveDocument;
                LayerTableRecord en_ltr = GetLayerByName(en.Layer, en_doc.Database, en_doc);
                if (en_ltr != null) en_color = en_ltr.Color;
            }
            foreach (Color k in colors)
            {
                if (k == en_color)
                {
                    ind_finded = i;
                    break;
                }
                i += 1;
            }
            if (ind_finded != -1)
            {
                // Entities whose color is not in the set add nothing. Color 192 polylines are
                // compared by their layer color, as they are registered.
                sq[ind_finded] += (en as Autodesk.AutoCAD.DatabaseServices.Polyline).Area;
            }
        }
        Point3d stpnt = new Point3d(0, 0, 0);
        com.get_pnt("Укажите точку",ref stpnt);
        int kk = 0;
        // dy is both the text height and the row spacing: row k is placed 2.5·k + 0.8 units below
        // the picked point.
        double dy = 2.5;

        DBText tt;
        foreach (Color k in colors)
        {
            tt = new DBText();
            tt.Position = new Point3d(stpnt.X, stpnt.Y - kk * dy - 0.8,0);
            tt.Color = k;
            tt.Height = dy;
            // The format rounds to a whole number padded to at least three digits, so 45.6 prints
            // as 046 and 1234.5 as 1235.
            tt.TextString = (String.Format("{0:000}", sq[kk]));
            com.add_Ent(tt);
            kk += 1;
               
        }
    }

    /// <summary>
    /// Returns a detached copy of the named layer record, or null when there is no document or no
    /// layer of that name. Each call locks the document and starts a transaction; when called from
    /// GET_LIST_ENTS, it runs nested inside that method's open transaction.
    /// </summary>
    public LayerTableRecord GetLayerByName(String name, Database db, Document doc)
    {
        if (doc == null)
        {
            return null;
        }
        LayerTableRecord ltr = null;

        using (DocumentLock acLckDoc = doc.LockDocument())
        {
            using (var t = db.TransactionManager.StartTransaction())
            {
                LayerTable lt = (LayerTable)t.GetObject(db.LayerTableId, OpenMode.ForWrite);
                if (lt.Has(name))
                {
                    DBObject obj = t.GetObject(lt[name], OpenMode.ForRead);
                    // The record is opened for read and upgraded; a copy is returned, as the record
                    // itself is closed when the transaction ends.
                    LayerTableRecord ltr_internal = (LayerTableRecord)t.GetObject(obj.Id, OpenMode.ForRead);
                    ltr_internal.UpgradeOpen();
                    ltr = (LayerTableRecord)ltr_internal.Clone();
                }
                t.Commit();
            }
        }
        return ltr;
    }

    /// <summary>
    /// Walks model space and returns copies of each Polyline, adding each one's color to cls. For
    /// color index 192 the layer's color is looked up, once per entity, and used instead. Returns
    /// null and leaves cls untouched when no document is active.
    /// </summary>
    public List<Entity> GET_LIST_ENTS(ref HashSet<Color> cls)
    {
        
        var doc = Application.DocumentManager.MdiActiveDocument;
        if (doc == null)
        {
            return null;
        }
        Database acCurDb = doc.Database;
        List<Entity> ents = new List<Entity>();
        //транакция для открытой чертежки
        using (Transaction t = acCurDb.TransactionManager.StartTransaction())
        {
            //доступ к таблице блоков
            BlockTable bt = (BlockTable)t.GetObject(acCurDb.BlockTableId, OpenMode.ForRead, false, true);
            //доступ к модельному пространству в котором хранятся объекты
            BlockTableRecord btr = (BlockTableRecord)t.GetObject(bt[BlockTableRecord.ModelSpace], OpenMode.ForRead, false, true);
            //берем коллекцию объектов на чертеже

            //переходим по коллекции объектов
            BlockTableRecordEnumerator ens = btr.GetEnumerator();
            ens.Reset();
            while (ens.MoveNext())
            {
                //добавляем в список
                Entity ent = t.GetObject(ens.Current, OpenMode.ForRead) as Entity;
                // Only Polyline entities are kept; every other type is skipped.
                if (ent is Polyline)
                {
                    if(ent.ColorIndex==192)
                    {
                        LayerTableRecord ltr = GetLayerByName(ent.Layer, acCurDb, doc);
                        if (ltr != null)
                        {
                            cls.Add(ltr.Color);
                        }
                    }
                    else
                    {
                        cls.Add(ent.Color);
                    }
                    // A copy is kept: the entity is closed when the transaction ends.
                    ents.Add((Entity)ent.Clone());
                }
            }
        }
        return ents;
    }

    [CommandMethod("PSM_SBORKA")]
    public void acad_comm_sborka()
    {

    }

    [CommandMethod("PSM_POLY_OBJ")]
    public void COMM_ADD_OBJ_POLY()
    {

        var polylines = get_user_ents("Укажите полилинию");
        // A null or empty result from get_user_ents ends the command, and so does a first entity
        // that is not a Polyline.
        if (polylines == null)
        {
            return;
        }
        Entity blk = null;
        bool s;
        com.get_ent("Укажите элемент",out s,out blk);
        if (!s)
        {
            return;
        }
        if (blk == null)
        {
            return;
        }
        if (!(blk is BlockReference))
        {
            return;
        }

        List<Entity> prod_ent = new List<Entity>();
        if (polylines.Count == 0)
        {
            return;
        }
        if (!(polylines[0] is Polyline))
        {
            return;
        }

        double first_dist = com.get_num("Стартовая длина");
        double interval = com.get_num("Интервал");
        // A zero interval would place copies at the same distance forever, because GetPointAtDist
        // would never fail.
        if (interval == 0)
        {
            return;
        }
        foreach (Polyline polyline in polylines)
        {
            double curr_dist = first_dist;
            // Copies start at first_dist and continue every interval further along. GetPointAtDist
            // throws once the distance leaves the polyline, which ends the loop. Example: length
            // 10, start 1 and interval 3 give copies at 1, 4, 7 and 10.
            while (true)
            {
                try
                {
                    Point3d posn = polyline.GetPointAtDist(curr_dist);
                    Entity next_blk = (blk.Clone() as Entity);
                    ((next_blk) as BlockReference).Position = posn;
                    prod_ent.Add(next_blk);
                    curr_dist += interval;
                }
                catch
                {
                    break;
                }
            }
        }
        com.add_Ents(prod_ent,false);

    }

    [CommandMethod("PSM_WEED")]
    public void acad_comm_weed_poly()
    {
        double dist_wd = com.get_num("Укажите дистанцию прореживания вершин полилинии");
        if (dist_wd <= 0)
        {
            return;
        }

        var polylines = get_user_ents("Выберите полилинию");
        if (polylines == null)
        {
            return;
        }
        if (!(polylines[0] is Polyline))
        {
            return;
        }
        List<Entity> prod_ent = new List<Entity>();
        List<ObjectId>  curr_ids = new List<ObjectId>();
        foreach (Entity en in polylines)
        {
            List<Point2d> pnt = new List<Point2d>();
            Polyline polyline = en as Polyline;
            // The original ids are kept so the source polylines can be deleted after the thinned
            // copies are added.
            curr_ids.Add(polyline.ObjectId);
            pnt.Add(polyline.GetPoint2dAt(0));
            // Keeps the first vertex. From each kept vertex, i advances until the path distance
            // reaches dist_wd, and that vertex is kept. Breaking past the end also ends this loop,
            // and the last vertex is added once afterwards. Example: vertices at path distances 0,
            // 1, 2.5, 3, 5 and 6 with distance 2 keep 0, 2.5, 5 and 6.
            for (int i=0; i<polyline.NumberOfVertices-1; )
            {
                Point3d cur_pnt = polyline.GetPoint3dAt(i);
                double length = 0;
                Point3d dst_pnt= new Point3d(0,0,0);
                do
                {
                    i += 1;
                    if (i > polyline.NumberOfVertices - 1)
                    {
                        break;
                    }
                    dst_pnt = polyline.GetPoint3dAt(i);
                    // Measures the distance along the path from the kept vertex to the next candidate;
                    // vertices are kept once this reaches the thinning distance.
                    length = polyline.GetDistAtPoint(dst_pnt) - polyline.GetDistAtPoint(cur_pnt);
                }
                while (length < dist_wd);
                // The last vertex is skipped here so it is not added twice.
                if (i < polyline.NumberOfVertices - 1)
                {
                    pnt.Add(new Point2d(dst_pnt.X,dst_pnt.Y));
                }
            }
            pnt.Add(polyline.GetPoint2dAt(polyline.NumberOfVertices-1));

            // The result is red and every bulge is 0, so arc segments become straight.
            Polyline pl_r = new Polyline();
            pl_r.ColorIndex = 1;
            for(int i=0;i<pnt.Count;i++)
            {
                pl_r.AddVertexAt(i, pnt[i], 0, 0, 0);
            }
            prod_ent.Add(pl_r);
        }
        // The new polylines are added before the originals are deleted.
        com.add_Ents(prod_ent, true);
        com.delete_EntByList(curr_ids);
    }

    [CommandMethod("PSM_BLK_EXPLODE_ATRRIB")]
    public void COMM_EXPLODE_ATTR()
    {
        bool status;
        Entity blk_en=null;
        com.get_ent("Укажите вставку блока",out status,out blk_en);
        if (!status)
        {
            return;
        }

        if (!(blk_en is BlockReference))
        {
            return;
        }
        DBObjectCollection blk_ext = new DBObjectCollection();
        var blk_ref = blk_en as BlockReference;
        var attCol = blk_ref.AttributeCollection;
        if (attCol == null)
        {
            return;
        }
        List<Entity> prod_ent = new List<Entity>();
        Document doc = Application.DocumentManager.MdiActiveDocument;
        Database db = doc.Database;
        // Each attribute is read in this transaction and copied into a plain DBText with its text,
        // position, height, style and rotation. The block reference itself is not changed here.
        using (Transaction trans = db.TransactionManager.StartTransaction())
        {
            foreach (ObjectId attId in attCol)
            {
                DBObject obj = trans.GetObject(attId, OpenMode.ForRead);
                AttributeReference attRef = obj as AttributeReference;
                DBText txt = new DBText(); 
                txt.TextString= attRef.TextString;
                txt.Position = attRef.Position;
                txt.Height= attRef.Height;
                txt.TextStyleId = attRef.TextStyleId;
                txt.Rotation = attRef.Rotation;

                prod_ent.Add(txt);
            }
 
            trans.Commit();
        }

        com.add_Ents(prod_ent,false);

    }
}
