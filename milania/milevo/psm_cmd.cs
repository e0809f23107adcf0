/*
 * Adds AutoCAD commands for borehole drawings: they read well numbers, elevation and wellhead
 * texts, hatches and lines from model space, then write labels, bars and block copies back into
 * the drawing. psm_select is the shared query behind most commands, returning model-space entities
 * filtered by DXF class name and optionally by layer. select_objs derives that filter from one
 * picked entity. PSM_SKVA_VODA pairs each number text with nearby elevation texts through
 * Find_voda, finds the matching _PSM_SKVA_ block, reads its bounds and wellhead through getTop,
 * and appends a bar and two texts to that block's definition. PSM_GEOL turns each well line plus
 * the hatches it crosses into GEO_SKV objects, sorts them and draws them side by side.
 */
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using System.Windows.Forms;
using System.Collections.Generic;
using obmevel.psm_knl;
using System.Runtime.InteropServices;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using System;
using System.Globalization;
using WinForms = System.Windows.Forms;

[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(milevo.psm_cmd))]
namespace milevo
{
    /// <summary>
    /// Holds no fields, so nothing carries over between commands; each command works only from
    /// picks and from fresh psm_select queries.
    /// </summary>
    public class psm_cmd
    {
        /// <summary>
        /// Returns every non-erased model-space entity whose DXF class name equals objTypeName,
        /// ignoring case. When SLOY is not null, the entity's layer must also equal SLOY exactly,
        /// with case significant. For example, psm_select("text", "0") returns the single-line
        /// texts on layer "0". Null is returned only when there is no active document or database;
        /// otherwise the list may be empty.
        /// </summary>
        public List<Autodesk.AutoCAD.DatabaseServices.Entity> psm_select(string objTypeName, string SLOY)
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null) { return null; }
            Database db = doc.Database;
            if (db == null) { return null; }

            var outList = new List<Autodesk.AutoCAD.DatabaseServices.Entity>();
            using (doc.LockDocument())
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    BlockTable acBlkTbl = tr.GetObject(db.BlockTableId, OpenMode.ForRead) as BlockTable;
                    BlockTableRecord acBlkTblRec = tr.GetObject(acBlkTbl[BlockTableRecord.ModelSpace], OpenMode.ForWrite) as BlockTableRecord;
                    foreach (ObjectId id in acBlkTblRec)
                    {
                        var findEnt = (tr.GetObject(id, OpenMode.ForRead)) as Autodesk.AutoCAD.DatabaseServices.Entity;
                        if (findEnt.IsErased) { continue; }
                        var objNameDxf = findEnt.GetRXClass().DxfName;
                        // Both sides are upper-cased, so "Text" and "TEXT" match; objTypeName must
                        // not be null.
                        if (objNameDxf.ToUpper() == objTypeName.ToUpper())
                        {
                            if (SLOY != null)
                            {
                                if (findEnt.Layer == SLOY)
                                {
                                    outList.Add(findEnt);
                                }
                            }
                            else
                            {
                                outList.Add(findEnt);

                            }
                        }
                    }
                    // Nothing is changed here; the commit only closes the transaction.
                    tr.Commit();
                }
            }
            return outList;
        }
        /// <summary>
        /// Picks one entity with prompt txt, then returns all model-space entities of the same kind
        /// on that entity's layer. A single-line text maps to "TEXT" and a block reference to
        /// "INSERT". A cancelled pick returns null, which callers treat as abort.
        /// </summary>
        public List<Autodesk.AutoCAD.DatabaseServices.Entity> select_objs(string txt)
        {
            string ret_text = "";
            bool is_OK;
            Autodesk.AutoCAD.DatabaseServices.Entity ent_scw;
            acad_Func.get_ent(txt, out is_OK, out ent_scw);
            if (!is_OK) { return null; }
            if (ent_scw is DBText) { ret_text = "TEXT"; }
            if (ent_scw is Autodesk.AutoCAD.DatabaseServices.BlockReference) { ret_text = "INSERT"; }
            return psm_select(ret_text, ent_scw.Layer);
        }
        /// <summary>
        /// определим границы блока
        /// </summary>
        /// <param name="blk"></param>
        /// <param name="ustie"></param>
        /// <param name="left"></param>
        /// <returns></returns>
        public double getTop(BlockReference blk, ref double ustie, ref double left)
        {
            // Both maxima start at double.MinValue so the first polyline sets them. If the block
            // holds no polylines, MinValue comes back as the top and is also written to left.
            var top = double.MinValue;
            double right = double.MinValue;
            var exploded = new DBObjectCollection();
            // Explode returns copies in world coordinates, and polylines are mapped back into
            // block-definition coordinates. Only polylines count toward the bounds, and texts are
            // read only for the wellhead value.
            blk.Explode(exploded);
            foreach (DBObject obj in exploded)
            {
                if (obj is Autodesk.AutoCAD.DatabaseServices.Polyline)
                {
                    (obj as Autodesk.AutoCAD.DatabaseServices.Polyline).TransformBy(blk.BlockTransform.Inverse());
                    // Extents are taken after the inverse transform, so the result is in
                    // block-definition units; a polyline reaching (12, 40) there gives top 40 and
                    // right 12 unless another one is larger.
                    double y = (obj as Autodesk.AutoCAD.DatabaseServices.Polyline).GeometricExtents.MaxPoint.Y;
                    double x = (obj as Autodesk.AutoCAD.DatabaseServices.Polyline).GeometricExtents.MaxPoint.X;
                    top = Math.Max(y, top);
                    right = Math.Max(x, right);
                }
                if (obj is DBText)
                {
                    DBText find_txt = (obj as DBText);
                    // Texts without the "уст." marker are ignored, and when several carry it the
                    // last one read wins; with none, ustie keeps the caller's value.
                    if (find_txt.TextString.IndexOf("уст.") >= 0)
                    {
                        var token = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                        ustie = Convert.ToDouble(find_txt.TextString.Replace("уст.", "").Replace(",", token).Replace( ".", token));
                    }
                }
            }
            // left receives the largest X found, not a minimum; the caller stores it in a variable
            // named right.
            left = right;
            return top;
        }
        /// <summary>
        /// With polosa nonzero it builds an open two-vertex polyline with constant width polosa, so
        /// it draws as a vertical bar centred at x + polosa/2, and w is not used. For example,
        /// CreateRect(-5, 10, 2, 6, 2) runs from (-4,10) to (-4,16) and covers x from -5 to -3.
        /// Otherwise it builds a closed w by h rectangle. Each vertex is inserted at index 0, so
        /// the stored order is reversed, but the shape is the same.
        /// </summary>
        public static Polyline CreateRect(double x, double y, double w, double h, double polosa = 0)
        {
            var pl = new Polyline();
            if (polosa != 0)
            {
                var p1 = new Autodesk.AutoCAD.Geometry.Point2d(x + polosa / 2, y);
                var p2 = new Autodesk.AutoCAD.Geometry.Point2d(x + polosa / 2, y + h);

                pl.AddVertexAt(0, p1, 0, polosa, polosa);
                pl.AddVertexAt(0, p2, 0, polosa, polosa);
            }
            else
            {
                var p1 = new Autodesk.AutoCAD.Geometry.Point2d(x, y);
                var p2 = new Autodesk.AutoCAD.Geometry.Point2d(x + w, y);
                var p3 = new Autodesk.AutoCAD.Geometry.Point2d(x + w, y + h);
                var p4 = new Autodesk.AutoCAD.Geometry.Point2d(x, y + h);
                pl.AddVertexAt(0, p1, 0, 0, 0);
                pl.AddVertexAt(0, p2, 0, 0, 0);
                pl.AddVertexAt(0, p3, 0, 0, 0);
                pl.AddVertexAt(0, p4, 0, 0, 0);
                pl.Closed = true;
            }
            return pl;
        }

        /// <summary>
        /// Расставляет данные горизонтов по отметке скважины
        /// номер скважины - отметка поверхности - отметки воды - отдельно добавляем блоки _PSM_SKVA_1..5
        /// </summary>
        [CommandMethod("PSM_SKVA_VODA")]
        public void COMM_GABARIT()
        {
            //запрос номера скважины
            var sel_texts_num = select_objs("Укажите текст номера скважины");
            // Each of the three picks aborts the command when select_objs returns null.
            if (sel_texts_num is null) { return; }
            //запрос отметки
            var sel_texts_vdsV = select_objs("Укажите отметки воды");
            if (sel_texts_vdsV is null) { return; }
            //запрос блока скважины
            var sel_texts_blk = select_objs("Укажите блок скважины");
            if (sel_texts_blk is null) { return; }
            // Find_voda refills this point for each number text: X and Y hold the two elevations,
            // and Z holds the well number.
            var find_pt = new Point3d(0,0,0);
            // Each element is cast to DBText, so the first pick has to be a text; a block pick
            // would fail the cast.
            foreach (DBText txtNum in sel_texts_num)
            {
                //получим номер скважины и отметку
                if (Find_voda(txtNum, sel_texts_vdsV, 70, ref find_pt))
                {
                    // A reference matches when its block name is "_PSM_SKVA_" followed by Z. A
                    // whole-number double prints without decimals, so well 3 matches
                    // "_PSM_SKVA_3". When several references share that name, each one appends its
                    // own set of entities to the same definition.
                    foreach (BlockReference selblk in sel_texts_blk)
                    {
                            //получим параметры вхождения блока в дан.скважину
                            if (selblk.Name == "_PSM_SKVA_" + find_pt.Z)
                            {
                                double ustie = 0;
                                double right = 0;
                                //получим границы блока - ищем самую высокую точку блока - там должна быть маркировка 
                                var top = getTop(selblk, ref ustie, ref right);
                                // Zero marks a block where no wellhead text was found, so that
                                // block is skipped; a real wellhead of exactly 0 is skipped too.
                                if (ustie != 0)
                                {
                                    // Elevation differences below the wellhead are scaled by 5
                                    // drawing units. For example, ustie 120, X 118.5 and Y 117
                                    // give 7.5 and 15; with top 40 the two levels fall at 32.5 and
                                    // 25.
                                    double dListy = (ustie - find_pt.X) * 5;
                                    double dVody = (ustie - find_pt.Y) * 5;
                                    var y1_u = top - dListy;
                                    var y2_v = top - dVody;
                                    // 2.5 is both the label text height and the smallest vertical
                                    // gap between the two labels that is left unchanged.
                                    var x1kol = 2.5;
                                    var dif = Math.Abs(y1_u - y2_v);
                                    var y1 = y1_u;
                                    var y2 = y2_v;
                                    // Labels closer than one text height are pushed 1 unit apart
                                    // each way. For example, 30 and 28.5 (gap 1.5) become 31 and
                                    // 27.5. Only the labels move; the bar below still uses the
                                    // unshifted levels.
                                    if (dif <= x1kol)
                                    {
                                        if(y1_u >  y2_v)
                                        {
                                            y1 = y1 + 1;
                                            y2 = y2 - 1;
                                        }
                                        else
                                        {
                                            y1 = y1 - 1;
                                            y2 = y2 + 1;
                                        }
                                    }
                                    // Labels sit at x = -17 in block coordinates and show two
                                    // decimals in the current culture's format.
                                    var upList = CreateText(new Point3d(-17, y1, 0), string.Format("{0:0.00}", find_pt.X), x1kol);
                                    var upVoda = CreateText(new Point3d(-17, y2, 0), string.Format("{0:0.00}", find_pt.Y), x1kol);
                                    // The bar spans x from -5 to -3 between the two scaled levels,
                                    // so equal elevations give a bar of zero height.
                                    var rectPl = CreateRect(-5, Math.Min(y1_u, y2_v), 2, Math.Abs(y1_u - y2_v), 2);
                                    // idd is overwritten by each append; every insertToBlock call
                                    // runs its own transaction, and the entities go into the block
                                    // definition shared by all its references.
                                    ObjectId idd = new ObjectId();
                                    insertToBlock(selblk, rectPl, ref idd);
                                    insertToBlock(selblk, upList, ref idd);
                                    insertToBlock(selblk, upVoda, ref idd);
                                }
                            }
                    }
                }
            }
        }
        /// <summary>
        /// The text is not in any database yet; a caller has to append it, as insertToBlock does.
        /// </summary>
        public DBText CreateText(Point3d p, string s, double htxt)
        {
            return new DBText() { Position = p, TextString = s, Height = htxt };
        }

        /// <summary>
        /// Opens the reference by its id to reach its definition, appends ent there for write, and
        /// returns the new id through id. ent must be a newly created object, since
        /// AddNewlyCreatedDBObject registers it with the transaction.
        /// </summary>
        private void insertToBlock(BlockReference blk, Entity ent, ref ObjectId id)
        {
            Database db = HostApplicationServices.WorkingDatabase;
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                BlockReference br = trans.GetObject(blk.ObjectId, OpenMode.ForRead) as BlockReference;
                BlockTableRecord btr = trans.GetObject(br.BlockTableRecord, OpenMode.ForWrite) as BlockTableRecord;
                id = btr.AppendEntity(ent);
                trans.AddNewlyCreatedDBObject(ent, true);
                trans.Commit();
            }
        }
        /// <summary>
        /// Appends a clone of the entity id_add into blk's definition and leaves the source where
        /// it is. If id_add does not open as an entity, nothing is added, but the transaction still
        /// commits.
        /// </summary>
        private void insertToBlockByID(BlockReference blk, ObjectId id_add)
        {
            Database db = HostApplicationServices.WorkingDatabase;
            using (Transaction trans = db.TransactionManager.StartTransaction())
            {
                Entity ent = trans.GetObject(id_add, OpenMode.ForRead) as Entity;
                if (ent != null)
                {
                    BlockReference br = trans.GetObject(blk.ObjectId, OpenMode.ForRead) as BlockReference;
                    BlockTableRecord btr = trans.GetObject(br.BlockTableRecord, OpenMode.ForWrite) as BlockTableRecord;
                    
                    Entity nEnt = ent.Clone() as Entity;
                    btr.AppendEntity(nEnt);
                    trans.AddNewlyCreatedDBObject(nEnt, true);
                }
                trans.Commit();
            }
        }

        /// <summary>
        /// поиск скважины и отметки
        /// </summary>
        /// <param name="txtNum">
        /// текст номера скважины
        /// </param>
        /// <param name="vdstxt">
        /// тексты отметок
        /// </param>
        /// <param name="maxDist">
        /// максимальное расстояние между точками в которых ищем текст
        /// </param>
        /// <param name="res">
        /// возвращаемая значения 1,2-отметки 3- номер скважины
        /// </param>
        /// <returns></returns>
        private bool Find_voda(DBText txtNum, List<Autodesk.AutoCAD.DatabaseServices.Entity> vdstxt, double maxDist, ref Point3d res)
        {
            // cntTextMax counts only the nearby texts that parsed; vds1 and vds2 are the two slots
            // that get filled.
            int cntTextMax = 0;
            int num = 0;
            double vds1 = 0;
            double vds2 = 0;
            try
            {
                // A number text that is not a plain integer returns false before res is touched.
                num = int.Parse(txtNum.TextString);
            }
            catch
            {
                return false;
            }
            // res is reset here and written again at the end, so it is set even when false is
            // returned.
            res = new Point3d(0, 0, 0);
            var point = new Autodesk.AutoCAD.Geometry.Point2d(txtNum.Position.X, txtNum.Position.Y);
            foreach (DBText txtC in vdstxt)
            {
                var point2 = new Autodesk.AutoCAD.Geometry.Point2d(txtC.Position.X, txtC.Position.Y);
                // Distance is measured in the XY plane and must be strictly below maxDist (70 from
                // PSM_SKVA_VODA). The order of vdstxt decides which texts are taken first.
                if (point.GetDistanceTo(point2) < maxDist)
                {
                    try
                    {
                        string instr = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                        // A first value of exactly 0 leaves vds1 looking empty. The next parsed
                        // value then lands in vds1 as well, and the result is returned with vds2
                        // still 0.
                        if (vds1 == 0) { vds1 = Convert.ToDouble(txtC.TextString.Replace(",", instr).Replace(".", instr)); }
                        else
                        {
                            vds2 = Convert.ToDouble(txtC.TextString.Replace(",", instr).Replace(".", instr));
                        }
                        // Only the first two nearby texts that parse are used. A text that fails to
                        // parse does not use up a slot.
                        cntTextMax++;
                        if (cntTextMax == 2) { break; }
                    }
                    catch
                    {
                        // An unparsable nearby text gets a red copy (colour index 1) added to the
                        // drawing as a visible marker; repeated runs add more copies.
                        var clone = (DBText)txtC.Clone();
                        var txt = new List<Entity>();
                        txt.Add(clone);
                        clone.ColorIndex = 1;
                        acad_Func.add_Ents(txt, false);
                    }
                }
            }
            res = new Point3d(vds1, vds2, num);
            if (cntTextMax == 2) { return true; }
            return false; 
        }

        /// <summary>
        /// добавить номер скважины к тексту устья
        /// </summary>
        [CommandMethod("PSM_GEOL_UST")]
        public void COMM_GEOL_UST()
        {
            // Repeats until either pick is cancelled.
            while (true)
            {
                bool ok = false;
                Autodesk.AutoCAD.DatabaseServices.Entity p1;
                acad_Func.get_ent("Укажите текст устья", out ok, out p1);
                if (!ok) { return; }
                Autodesk.AutoCAD.DatabaseServices.Entity p2;
                acad_Func.get_ent("Укажите текст номера скважины", out ok, out p2);
                if (!ok) { return; }
                // Only a single-line wellhead text paired with an MText number is joined; any
                // other pair is ignored without a message and the loop asks again.
                if ((p1 is DBText) && (p2 is MText))
                {
                    // The "number:wellhead" form is what PSM_GEOL later splits on ':'; the joined
                    // text takes the wellhead text's place, which PSM_GEOL would otherwise read first.
                    string s = (p2 as MText).Text + ":" + (p1 as DBText).TextString;
                    // The joined text takes the wellhead text's position, height and layer, and is
                    // coloured green (index 3).
                    DBText dbt = new DBText();
                    dbt.TextString = s;
                    dbt.Position = (p1 as DBText).Position;
                    dbt.Height = (p1 as DBText).Height;
                    dbt.ColorIndex = 3;
                    dbt.Layer = (p1 as DBText).Layer;

                    acad_Func.add_Ents(new List<Autodesk.AutoCAD.DatabaseServices.Entity>() { dbt}, false);
                    // The MText number stays in place, and only the original wellhead text is
                    // erased.
                    ent_delete(p1.ObjectId);
                }

            }
        }
        /// <summary>
        /// расставляет номера скважин
        /// </summary>
        [CommandMethod("PSM_GEOL_NUMS")]
        public void COMM_GEOL_NUMS()
        {
            bool ok = false;
            // Numbering starts at 53 on every run and goes up by one for each line picked.
            int startNumber = 53;
            while (true)
            {
                Autodesk.AutoCAD.DatabaseServices.Entity p1;
                acad_Func.get_ent("Укажите отрезок", out ok, out p1);
                if (!ok) { return; }
                if (p1 is Autodesk.AutoCAD.DatabaseServices.Line)
                {
                    DBText dbt = new DBText();

                    // The text goes at the line's start point, the exact spot where PSM_GEOL looks
                    // for a label on each line.
                    dbt.Position = ((Autodesk.AutoCAD.DatabaseServices.Line)p1).StartPoint;
                    dbt.TextString = startNumber.ToString();
                    dbt.Layer = p1.Layer;                    
                    dbt.Height = 3.5;

                    acad_Func.add_Ents(new List<Autodesk.AutoCAD.DatabaseServices.Entity>() { dbt }, false);
                    startNumber++;

                }

            }
        }
        /// <summary>
        /// Делает блок в центре окружности
        /// </summary>
        [CommandMethod("PSM_MAKE_PIKET_FROM_CIRCLE")]
        public void GET_MAKE_PIKET()
        {
            bool ok = false;
            Autodesk.AutoCAD.DatabaseServices.Entity p1;
            acad_Func.get_ent("Укажите блок отметки:", out ok, out p1);
            // A cancelled or non-block first pick ends the command without a message.
            if (p1 is Autodesk.AutoCAD.DatabaseServices.BlockReference)
            {
                //окружность
                Autodesk.AutoCAD.DatabaseServices.Entity p2;
                acad_Func.get_ent("Укажите окружность:", out ok, out p2);
                if (ok)
                {
                    // Every circle in model space on the picked circle's layer is replaced, the
                    // picked one included.
                    var selects = psm_select("CIRCLE", p2.Layer);
                    foreach (var cScw in selects)
                    {
                        // Each circle gets a clone of the picked reference centred on it, and then
                        // the circle is erased.
                        var blk = p1.Clone() as Autodesk.AutoCAD.DatabaseServices.BlockReference;
                        blk.Position = (cScw as Autodesk.AutoCAD.DatabaseServices.Circle).Center;
                        acad_Func.add_Ent(blk);
                        ent_delete(cScw.ObjectId);
                    }                   
                }
            }
        }
        /// <summary>
        /// Circles, ellipses and arcs give their geometric centre (for an arc, the centre of its
        /// circle, not the middle of the arc). Any other entity gives the middle of its extents; a
        /// line from (0,0) to (10,4) gives (5,2). Z is dropped, and SetH is stored as the result's
        /// ID.
        /// </summary>
        public obmevel.psm_knl.psm_Kernel.piket acadnet_primitive_GetCentrByEnt(Autodesk.AutoCAD.DatabaseServices.Entity ent, string SetH = "")
        {
            Point3d end = new Point3d(0, 0, 0);
            obmevel.psm_knl.psm_Kernel.piket outk = null;
            if (ent is Autodesk.AutoCAD.DatabaseServices.Circle)
            {
                end = (ent as Autodesk.AutoCAD.DatabaseServices.Circle).Center;
            }
            else if ((ent is Autodesk.AutoCAD.DatabaseServices.Ellipse))
            {
                end = (ent as Autodesk.AutoCAD.DatabaseServices.Ellipse).Center;
            }
            else if ((ent is Autodesk.AutoCAD.DatabaseServices.Arc))
            {
                end = (ent as Autodesk.AutoCAD.DatabaseServices.Arc).Center;
            }
            else
            {
                var e = ent.GeometricExtents;
                outk = new obmevel.psm_knl.psm_Kernel.piket(e.MinPoint.X + (e.MaxPoint.X - e.MinPoint.X) / 2, e.MinPoint.Y + (e.MaxPoint.Y - e.MinPoint.Y) / 2);
            }
            if (outk == null) { outk = new obmevel.psm_knl.psm_Kernel.piket(end.X, end.Y); }
            outk.ID = SetH;
            return outk;
        }
        /// <summary>
        /// Делает блок в центре любого объекта
        /// </summary>
        [CommandMethod("PSM_MAKE_BLOCK_FROM_OBJ")]
        public void GET_MAKE_BLK()
        {
            bool ok;
            Autodesk.AutoCAD.DatabaseServices.Entity p1;
            acad_Func.get_ent("Укажите блок:", out ok, out p1);
            int cnt = 0;
            if (p1 is Autodesk.AutoCAD.DatabaseServices.BlockReference)
            {
                //элемент
                Autodesk.AutoCAD.DatabaseServices.Entity p2;
                acad_Func.get_ent("Укажите элемент:", out ok, out p2);
                if (ok)
                {
                    // All model-space entities with the picked element's DXF name and layer are
                    // replaced, not just the picked one.
                    var selects = psm_select(p2.GetRXClass().DxfName.ToUpper(), p2.Layer);
                    foreach (var cScw in selects)
                    {
                        var blk = p1.Clone() as Autodesk.AutoCAD.DatabaseServices.BlockReference;
                        var ptEnd = acadnet_primitive_GetCentrByEnt(cScw);
                        blk.Position = new Point3d(ptEnd.x, ptEnd.y, 0);
                        cnt++;
                        acad_Func.add_Ent(blk);
                        ent_delete(cScw.ObjectId);
                    }
                }
            }
            // The count is shown even when the command ends early, in which case it reads 0.
            MessageBox.Show("Добавлено " + cnt.ToString() + " элементов.");
        }

        /// <summary>
        /// Erases one entity under a document lock. Any exception from opening or erasing is
        /// swallowed, and the transaction still commits.
        /// </summary>
        public static void ent_delete(ObjectId id)
        {
            Database db = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Database;
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            using (doc.LockDocument())
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    try
                    {
                        Entity e = tr.GetObject(id, OpenMode.ForWrite) as Entity;
                        if (e != null) { e.Erase(); }
                    }
                    catch { }
                    tr.Commit();
                }
            }
        }

        /// <summary>
        /// расставляет данные
        /// </summary>
        [CommandMethod("PSM_GEOL")]
        public void COMM_EXECUTE()
        {
            // Hatches and MTexts are read from every layer, well labels and well lines from
            // "_PSM_LINE", and soil names from layer "0".
            var zalivka = psm_select("HATCH", null);
            var texts = psm_select("MTEXT", null);
            var numScvs = psm_select("TEXT", "_PSM_LINE");
            var numSLine = psm_select("LINE", "_PSM_LINE");
            var names = psm_select("TEXT", "0");
            // Only a missing document makes psm_select return null, so these checks also cover the
            // other lists.
            if (names == null) { return; }
            if (numSLine == null) { return; }

            var textSloy = new List<Autodesk.AutoCAD.DatabaseServices.MText>();
            double dd = 0;
            // Keeps only MTexts whose whole trimmed content parses in the current culture to a
            // number below 50; negative values also qualify.
            foreach (var mt in texts)
            {
                try
                {
                    dd = Convert.ToDouble((mt as MText).Text.Trim());
                    if (dd < 50) { textSloy.Add((mt as MText)); }
                }
                catch { }
            }

            List<GEO_SKV> gsk = new List<GEO_SKV>();
            // Each line on "_PSM_LINE" becomes one well, described by the label whose insertion
            // point equals the line's start point exactly.
            foreach (var line in numSLine)
            {
                int numM = 0;
                double dMetr = 0;
                foreach (var mtCase in numScvs)
                {
                    if ((mtCase as DBText).Position.X == (line as Autodesk.AutoCAD.DatabaseServices.Line).StartPoint.X)
                    {
                        if ((mtCase as DBText).Position.Y == (line as Autodesk.AutoCAD.DatabaseServices.Line).StartPoint.Y)
                        {
                            // The label must read "number:value". For example, "12:145,30" gives
                            // well 12 and 145.30 under a comma-decimal culture. A label without a
                            // colon, or a number beyond the Int16 range, throws.
                            string[] arrMCase = ((mtCase as DBText).TextString).Split(':');
                            numM = Convert.ToInt16(arrMCase[0].Trim());
                            dMetr = Convert.ToDouble(arrMCase[1].Trim());
                            break;
                        }
                    }
                }
                GEO_SKV skv = new GEO_SKV(dMetr);
                skv.num = numM;
                // Lines without a matching label keep number 0 and are left out of the drawing
                // entirely.
                if (skv.num > 0)
                {
                    foreach (Hatch zal in zalivka)
                    {
                        var ext = zal.GeometricExtents;
                        using (Point3dCollection p3col = new Point3dCollection())
                        {
                            // Each hatch is tested by intersecting the well line, flattened to Z =
                            // 0, with the diagonal of the hatch's extents. For example, extents
                            // (0,0)-(10,10) and a vertical line at x = 4 from y = 12 down to -2
                            // meet at (4,4), so that hatch counts for this well.
                            using (var lineS = new Autodesk.AutoCAD.DatabaseServices.Line(new Point3d(ext.MinPoint.X, ext.MinPoint.Y, 0), new Point3d(ext.MaxPoint.X, ext.MaxPoint.Y, 0)))
                            {
                                var p = (line as Autodesk.AutoCAD.DatabaseServices.Line).StartPoint;
                                var p1 = new Point3d(p.X, (line as Autodesk.AutoCAD.DatabaseServices.Line).StartPoint.Y, 0);
                                p = (line as Autodesk.AutoCAD.DatabaseServices.Line).EndPoint;
                                var p2 = new Point3d(p.X, (line as Autodesk.AutoCAD.DatabaseServices.Line).EndPoint.Y, 0);
                                using (var lineH = new Autodesk.AutoCAD.DatabaseServices.Line(p1, p2))
                                {
                                    lineH.IntersectWith(lineS, Intersect.OnBothOperands, p3col, 0, 0);
                                }
                            }
                            if (p3col.Count > 0)
                            {


                                double celoe = 0;
                                // The first numeric MText whose extents centre lies strictly
                                // inside the hatch's extents supplies the hatch's value.
                                foreach (Autodesk.AutoCAD.DatabaseServices.MText mt in textSloy)
                                {
                                    if (InRect(mt, ext))
                                    {
                                        celoe = Convert.ToDouble(mt.Text.Trim());
                                        break;
                                    }
                                }

                                // The first layer-"0" text inside the extents names the soil.
                                // Without one, the name becomes "_" and the text point stays
                                // (0,0).
                                string soil = "";
                                Autodesk.AutoCAD.Geometry.Point2d p2dText = new Autodesk.AutoCAD.Geometry.Point2d(0, 0);
                                foreach (Autodesk.AutoCAD.DatabaseServices.DBText dbText in names)
                                {
                                    if (InRect(dbText, ext))
                                    {
                                        soil = dbText.TextString;
                                        p2dText = new Autodesk.AutoCAD.Geometry.Point2d(dbText.Position.X, dbText.Position.Y);
                                        break;
                                    }
                                }
                                if (soil == "") { soil = "_"; }
                                // Hatches without a positive value are not recorded, but the well
                                // is added below even if none of its hatches were kept.
                                if (celoe > 0)
                                {
                                    skv.gsl.Add(new GEO_SLOY(zal, celoe, p2dText, soil));
                                }
                            }
                        }
                    }
                    gsk.Add(skv);
                }
            }
            double x = 0;
            // Wells are sorted over the whole list before drawing.
            acad_Func.SortN(ref gsk, 0, gsk.Count - 1);
            // With m = 5, each well is drawn with CreateImage(10, 5, 100, x), and x moves 35 units
            // per well: 0, 35, 70 and so on.
            int m = 5;
            foreach (GEO_SKV skv in gsk)
            {
                skv.CreateImage(2 * m, m, 100, x);
                x += 7 * m;
            }
        }
        public Point2d Centr2d(Autodesk.AutoCAD.DatabaseServices.Extents3d e)
        {
                   
            // Midpoint of the extents; for example, min (2,4) and max (6,10) give (4,7).
            return new Point2d(e.MinPoint.X + Math.Abs(e.MinPoint.X - e.MaxPoint.X)/2,e.MinPoint.Y + Math.Abs(e.MinPoint.Y - e.MaxPoint.Y) / 2); 
        }
        /// <summary>
        /// Tests the centre of the entity's extents against ext with strict comparisons, so a
        /// centre lying exactly on an edge counts as outside.
        /// </summary>
        public bool InRect(Autodesk.AutoCAD.DatabaseServices.Entity mt, Autodesk.AutoCAD.DatabaseServices.Extents3d ext)
        {
            var mtext = mt.GeometricExtents;
            var x = mtext.MinPoint.X+(mtext.MaxPoint.X - mtext.MinPoint.X) / 2;
            var y = mtext.MinPoint.Y + (mtext.MaxPoint.Y - mtext.MinPoint.Y) / 2;

            if (x > ext.MinPoint.X)
            {
                if (x < ext.MaxPoint.X)
                {
                    if (y > ext.MinPoint.Y)
                    {
                        if (y < ext.MaxPoint.Y) return true;
                    }
                }
            }
            return false;
        }



        /// <summary>
        /// Moves the entity by distxy in X and Y only. It is opened with erased objects excluded
        /// and locked layers overridden, so entities on locked layers move too. Objects that are
        /// not entities are left alone, and the transaction still commits.
        /// </summary>
        public void acadnet_Primitive_move_ByID(Autodesk.AutoCAD.DatabaseServices.ObjectId id, Autodesk.AutoCAD.Geometry.Point2d distxy, Database db)
        {
            using (var trans = db.TransactionManager.StartTransaction())
            {
                DBObject obj = trans.GetObject(id, OpenMode.ForWrite, false, true);
                if (obj is Entity)
                {
                    Entity entt = (Entity)obj;
                    Autodesk.AutoCAD.Geometry.Vector3d from = new Vector3d(distxy.X, distxy.Y, 0);
                    Matrix3d matrix = Matrix3d.Displacement(from);
                    // The object is already open for write, so the upgrade runs only when it is
                    // not write-enabled.
                    if (!entt.IsWriteEnabled) { entt.UpgradeOpen(); }
                    entt.TransformBy(matrix);
                }
                trans.Commit();
            }
        }
    }
}
