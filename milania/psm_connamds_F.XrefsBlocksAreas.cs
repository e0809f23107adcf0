/*
 * Adds AutoCAD commands for working with drawings. They list and detach external references,
 * explode certain block inserts in model space, recolour circles that contain hatch centres or
 * that match nearby line pairs, total floor areas inside site outlines, step through connection
 * keywords, and scale or lengthen selected entities. The two area commands share one pipeline:
 * acad_Func.get_ent_center gives each entity a point, and point_InPolygone tests that point
 * against a polyline by turning its vertices into a piket chain with
 * acadnet_primitive_LoadCoordPolyLine2D. Results are written back as DBText labels through
 * acad_Func.add_Ent. The reference form is kept in the shared psm_vars.frmWA so the command reuses
 * one instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using obmevel.psm_knl;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using System.Windows.Forms;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using milevo;
using Autodesk.AutoCAD.Colors;
using milania;
// acdbmgd.dll
using AcGe = Autodesk.AutoCAD.Geometry;

public partial class psm_connamds_F
{
    /// <summary>
    /// Walks every block table record and keeps those that come from external references. The ids
    /// go into the returned list and each record's PathName goes into Names at the same index, so
    /// ids[i] pairs with Names[i]. Names is cleared before the document check, so with no active
    /// document it comes back empty and the method returns null.
    /// </summary>
    public List<ObjectId> getlist_attch(string filterName, ref List<string> Names)
    {
        if (Names == null) return null;
        //filterName - фильтр для внешней ссылки, если "" то выбираются все ссылки

        Names.Clear();
        
        Document doc = Autodesk
            .AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        if (doc == null) return null;

        List<ObjectId> ids = new List<ObjectId>();
        Database db = doc.Database;
        // The lock is held for the whole scan; records are opened with Open instead of a
        // transaction, and each using block closes its object when it ends.
        using (doc.LockDocument())
        {
            using (BlockTable blockTable =
            db.BlockTableId.Open(OpenMode.ForRead) as BlockTable)
            {
                foreach (ObjectId idBtr in blockTable)
                {
                    using (BlockTableRecord btr =
                      idBtr.Open(OpenMode.ForRead) as BlockTableRecord)
                    {
                        if (btr.IsFromExternalReference)
                        {
                            
                            // An empty filter takes every reference; any other value keeps only
                            // records whose block name contains it.
                            if (filterName == "")//настройки фильтра
                            {
                                Names.Add(btr.PathName);//добваление имен
                                ids.Add(idBtr);//добавление ИД
                            }
                            else
                            {
                                // The match uses the block Name with a case-sensitive IndexOf,
                                // while Names receives PathName, so the stored text can differ
                                // from the text that matched.
                                if (btr.Name.IndexOf(filterName) != -1)
                                {
                                    Names.Add(btr.PathName);
                                    ids.Add(idBtr);
                                }
                            }
                        }
                    }
                }
            }
        }
        return ids;
    }
    /// <summary>
    /// Detaches each block table record id in turn, such as those returned by getlist_attch; a null
    /// list or no active document does nothing.
    /// </summary>
    public void Xref_delete(List<ObjectId> idsXref)
    { //отключение внешних ссылок
        if (idsXref == null) return;

        Document doc = Autodesk
            .AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        if (doc == null) return;

        Database db = doc.Database;
        using (doc.LockDocument())
        {
            foreach (ObjectId Id in idsXref)
            {
                db.DetachXref(Id);
            }
        }
    }

    /// <summary>
    /// Shows the reference window modelessly and on top; the form object is created only on the
    /// first call and reused afterwards.
    /// </summary>
    [CommandMethod("PSM_REF_DIA")]
    public void COMM_ATTACH_MANAGER()
    {
        if (psm_vars.frmWA == null)
        {
            psm_vars.frmWA = new FrmRefWork();
        }
        psm_vars.frmWA.TopMost = true;
        psm_vars.frmWA.StartPosition = FormStartPosition.CenterScreen;
        psm_vars.frmWA.Show();

    }

    
    [CommandMethod("PSM_BLK_EXPLODE")]
    public void COMM_EXPLODE_INSERT()
    {
        EXPLODE_INSERT(true);
    }

    /// <summary>
    /// Finds model-space inserts whose upper-cased block name contains MSDELEM or DIMTXT and
    /// explodes each one a single level. It adds the pieces to the drawing and erases the original
    /// inserts. With flmsg false the summary message box is suppressed.
    /// </summary>
    public void  EXPLODE_INSERT(bool flmsg)
    {
        List<Entity> ents = new List<Entity>();
        Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        Database db = HostApplicationServices.WorkingDatabase;

        List<Entity> entsSource = new List<Entity>();
        List<Entity> entsNew = new List<Entity>();

        // Nothing is changed inside this transaction; entities are only read and exploded, and the
        // changes to the drawing happen after it commits.
        using (Transaction tr = db.TransactionManager.StartTransaction())
        {
            BlockTableRecord btr = (BlockTableRecord)
           tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);

            foreach (ObjectId objId in btr)
            {
                Entity ent = (Entity)tr.GetObject(objId, OpenMode.ForRead);

                if (ent is BlockReference)
                {
                    string name = ((BlockReference)ent).Name.ToUpper();
                    // The name is upper-cased first, so a block named msdelem_1 also matches.
                    if (name.IndexOf("MSDELEM") != -1 || name.IndexOf("DIMTXT") != -1)
                    {
                        DBObjectCollection procColl = new DBObjectCollection();
                        // Explode fills procColl with new entities that are not yet in the
                        // database; the insert itself stays unchanged.
                        ent.Explode(procColl);

                        foreach (Entity entn in procColl)
                        {
                            entsNew.Add(entn);
                        }
                        entsSource.Add(ent);//сохраняем исходный объект для последующего удаления
                    }
                }
            }
            tr.Commit();
        }

        // Pieces are added before the sources are erased. The source entities are used after their
        // transaction only for their ObjectId.
        acad_Func.add_Ents(entsNew);//добавляем элементы связанные с блоком
        foreach (Entity en in entsSource)//удаляем блоки
        {
            acad_Func.delete_EntById(en.ObjectId);
        }
        ////override для вывода сообщения
        if (flmsg)
        {
            // Counts are the number of pieces created and the number of inserts removed; for
            // example, two inserts of five entities each report 10 and 2.
            MessageBox.Show("Добавлено: " + entsNew.Count+" элементов"+'\n'+ "Удалено: " + entsSource.Count+ " вставок блоков");
        }

       
    }


    /// <summary>
    /// Asks for circles and then hatches. For each circle, the first hatch whose centre lies in
    /// that circle, as decided by PntInRound, gets colour 30 along with the circle.
    /// </summary>
    [CommandMethod("PSM_OPTIMA_HATH")]
    public void acad_comm_hh_optimize()
    {
        List<Entity> entsCircle = get_user_ents("Выберите окружность");
        List<Entity> entsHatch = get_user_ents("Выберите штриховку");

        if (entsHatch == null) { return; }
        if (entsCircle == null) { return; }

        // Only the first selected entity of each set is type-checked; the rest are cast with as
        // when used.
        if (!(entsHatch[0] is Autodesk.AutoCAD.DatabaseServices.Hatch))
            return;
        if (!(entsCircle[0] is Autodesk.AutoCAD.DatabaseServices.Circle))
            return;
        
        ///Поиск центра штриховки
        foreach(Autodesk.AutoCAD.DatabaseServices.Entity entCirle in entsCircle)
        {
            foreach(Autodesk.AutoCAD.DatabaseServices.Entity entHatch in entsHatch)
            {
                // The hatch centre is recomputed for every circle, and one hatch can match and
                // recolour several circles.
                Point3d pointHatch = acad_Func.get_ent_center(entHatch);
                if(PntInRound(pointHatch, entCirle as Autodesk.AutoCAD.DatabaseServices.Circle, 0))
                {
                    acad_Func.SetColor_ByID(entCirle.ObjectId, 30);
                    acad_Func.SetColor_ByID(entHatch.ObjectId, 30);
                    // Leaving after the first hit limits each circle to one hatch.
                    break; 
                }
            }
        }
    }
    [CommandMethod("PSM_OPTIMA_LINE")]
    public void acad_comm_ograda_optimize()
    {
        List<Entity> entsLines = get_user_ents("Выберите отрезок");
        List<Entity> entsCircle = get_user_ents("Выберите окружность");

        if (entsLines == null) { return; }
        if (entsCircle == null) { return; }

        
        if (!(entsLines[0] is Autodesk.AutoCAD.DatabaseServices.Line))
            return;
        if (!(entsCircle[0] is Autodesk.AutoCAD.DatabaseServices.Circle))
            return;

        int k = 0;  
        foreach (Autodesk.AutoCAD.DatabaseServices.Entity entLineA in entsLines)//поиск первых точек вокруг
        {
            k++;
            foreach (Autodesk.AutoCAD.DatabaseServices.Entity entLineB in entsLines)
            {
                // The pair is ordered, so lines A and B are tested both as (A,B) and as (B,A).
                if(((entLineA as Autodesk.AutoCAD.DatabaseServices.Line).StartPoint.DistanceTo((entLineB as Autodesk.AutoCAD.DatabaseServices.Line).StartPoint) < 10)&& entLineA.ObjectId!=entLineB.ObjectId)
                {
                    foreach (Autodesk.AutoCAD.DatabaseServices.Entity entCircle in entsCircle)
                    {
                        var k1 = (entCircle as Autodesk.AutoCAD.DatabaseServices.Circle).Radius;
                        if(IsShod(entLineA as Autodesk.AutoCAD.DatabaseServices.Line, entLineB as Autodesk.AutoCAD.DatabaseServices.Line, entCircle as Autodesk.AutoCAD.DatabaseServices.Circle))
                        {
                            acad_Func.SetColor_ByID(entLineA.ObjectId, 1);
                            acad_Func.SetColor_ByID(entLineB.ObjectId, 1);
                            acad_Func.SetColor_ByID(entCircle.ObjectId, 3);
                            break;
                        }
                    }
                }
            }
            // On every 5000th outer line the command shows the count and returns, so at most 5000
            // outer lines are examined; with 12000 lines it stops after the 5000th.
            if (k % 5000 == 0) {
                MessageBox.Show("k = " + k.ToString());
                return;
            }
              
        }
    }
    /// <summary>
    /// Takes site outlines from the layer of a picked outline, floor-count texts from the layer of
    /// a picked text, and building sections from a polyline layer and/or exploded inserts. For each
    /// site it sums floors × section area over the sections whose centres lie inside it. It labels
    /// each section term and the site total, and adds a derived Q line.
    /// </summary>
    [CommandMethod("PSM_GET_AREA_1")]
    public void acad_comm_get_area_01()                        
    {
        //1. выбираем контур площадки теплоснабжения
        Entity ent_szz = null;
        bool fl = false;
        acad_Func.get_ent("Укажите контур площадки теплоснабжения", out fl, out ent_szz);
        if (!fl) return;

        //2. выбираем все площадки теплоснабжения (ПТ)
        List<Entity> entsSZZ = new List<Entity>();
        string layer_szz = ent_szz.Layer;
        // Every entity on the picked outline's layer becomes a site, not just the picked one.
        acad_Func.get_Ents_criteria(layer_szz, ref entsSZZ, true);

        
        //3. выбираем текст об этажности (для 1-строчного текста)
        Entity ent_text_floor = null;
        bool fl2 = false;
        acad_Func.get_ent("Укажите текст с этажностями", out fl2, out ent_text_floor);
        if (!fl2) return;
        
        List<Entity> entsFloor = new List<Entity>();
        acad_Func.get_Ents_criteria(ent_text_floor.Layer, ref entsFloor, false);
        if (entsFloor.Count == 0)
        {
            MessageBox.Show("Нет набора однострочных текстов." + '\n' + "Возможно был указан многострочный текст этажа");
            return;
        }


        //4. выбираем блок секции здания (если выбрано более одного блока).  
        // Если блок не выбран, то следующим шагом указывается полилиния 
        List<Entity> entsSection = new List<Entity>();
        Entity ent_blk_section = null;
        bool fl3 = false;
        acad_Func.get_ent("Укажите блок секции здания (необязательно)", out fl3, out ent_blk_section);

        Entity ent_pline_section = null;
        bool fl4 = false;
        acad_Func.get_ent("Укажите полилинию секции здания", out fl4, out ent_pline_section);
        if (fl4)
        {
            acad_Func.get_Ents_criteria(ent_pline_section.Layer, ref entsSection, true);//добавляем сущности полилиний
        }

        // Every insert in the drawing is exploded here, and all polylines among its first-level
        // pieces join the sections.
        if (fl3)
        {
            List<Entity> entsBlk = new List<Entity>();
            acad_Func.get_Ents_criteria_type("INSERT", ref entsBlk);
            foreach (Entity entBlk in entsBlk)
            {
                BlockReference blk = entBlk as Autodesk.AutoCAD.DatabaseServices.BlockReference;
                DBObjectCollection procColl = new DBObjectCollection();
                blk.Explode(procColl);
                foreach (Autodesk.AutoCAD.DatabaseServices.DBObject obj in procColl)
                {
                    if (obj is Autodesk.AutoCAD.DatabaseServices.Polyline)
                    {
                        entsSection.Add(obj as
                         Autodesk.AutoCAD.DatabaseServices.Polyline);//добавляем полилинию
                    }           
                }
            }
        }

        MessageBox.Show("Секций = " + entsSection.Count + '\n' + "Площадок = " + entsSZZ.Count + '\n' + "Этажей = " + entsFloor.Count);
        
        //5. вычисляем
        int k = 1;
        // k numbers sites in list order and is advanced for every site, so the labels S-1, S-2
        // follow that order even when a site gets no label.
        foreach (Entity ent_PS in entsSZZ)
        {
            Point3d pointPS = acad_Func.get_ent_center(ent_PS);
            double S_total = 0;
            foreach (Entity ent_S in entsSection)//проходим по всем секциям
            {
                double S_tec = 0;
                int flr1 = 0;
                Point3d pointS = acad_Func.get_ent_center(ent_S);
                // A section counts for a site when the section's centre point is inside the site
                // polygon; 0 means inside.
                if (point_InPolygone(pointS, ent_PS as Polyline) == 0)//проверка на вхождение полилинии (секции) в полилинию (площадку) 
                {
                    foreach (Entity ent_Floor in entsFloor)
                    {
                        Point3d pointT = acad_Func.get_ent_center(ent_Floor);//проверка на вхождение точки (этажа) в полилинию (секцию) 
                        if (point_InPolygone(pointT, ent_S as Polyline) == 0)
                        {
                            // The text must parse as a plain integer; otherwise Parse throws and
                            // the command stops with the labels added so far left in the drawing.
                            // Each floor text inside a section adds its own term, so two texts in
                            // one section add its area twice.
                            flr1 = Int32.Parse((ent_Floor as DBText).TextString.Trim());// определяем этажность
                            S_tec = flr1 * (ent_S as Polyline).Area;
                            S_total += S_tec;

                            DBText txt1 = new DBText();
                            txt1.Height = 3.5;
                            string lbl_S = "S[" + flr1 + "] = ";
                            txt1.ColorIndex = 5;
                            // The format {0:000} rounds to an integer padded to at least three
                            // digits; for example, 45.6 becomes 046.
                            txt1.TextString = lbl_S+ string.Format("{0:000}", S_tec);
                            txt1.Position = pointS;
                            acad_Func.add_Ent(txt1);
                        }
                    }
                }
            }
            // Sites without any matched section get no labels at all.
            if (S_total > 0)//если площадь S <=0, то выводить не будем
            {
                DBText txt = new DBText();
                txt.Height = 3.5;
                string nps = "S-" + k;
                txt.ColorIndex = 6;
                txt.TextString = string.Format("{0:#0}", S_total) + "=" + nps;
                txt.Position = pointPS;
                acad_Func.add_Ent(txt);

                DBText txt2 = new DBText();
                txt2.Height = 3.5;
                txt2.ColorIndex = 1;
                // The total is rounded to an integer through the same format string, then
                // multiplied by about 9e-5. For example, 1234.4 gives 1234, then Q = 0.111060,
                // printed as 0.1111.
                double Q_total = (int.Parse(string.Format("{0:#0}", S_total)) * 8.999999999999999e-05);
                txt2.TextString = "Q = " + string.Format("{0:#0.0000}", Q_total) + " Гкал*ч"+nps;
                txt2.Position = new Point3d(pointPS.X, pointPS.Y- 4, 0);
                acad_Func.add_Ent(txt2);
            }
            k++;
        }
    }
    /// <summary>
    /// Treats every entity on the picked outline's layer as a site. Every insert in the drawing is
    /// a building fragment whose ЭТАЖ attribute gives its floor count. The fragment's exploded
    /// polylines with centres inside a site add area × floors to that site's sum. The labels follow
    /// the scheme of PSM_GET_AREA_1.
    /// </summary>
    [CommandMethod("PSM_GET_AREA")]
    public void acad_comm_get_area()                                //обобщенный метод, считает площадь с блоками и этажностью
    {
        //1. выбираем полилинию
        Entity ent = null;
        bool fl = false;
        acad_Func.get_ent("Укажите контур площадки", out fl, out ent);
        if (!fl) return;
        
        //2. выбираем этажность
        Entity ent1 = null;
        bool fl1 = false;
        acad_Func.get_ent("Укажите блок фрагмента здания", out fl1, out ent1);
        if (!fl1) return;
        
        //3. выбираем все блоки
        List<Entity> ents_block = new List<Entity>();
        // Insert and site lists are gathered once and reused for every site, so each insert is
        // exploded again for every site polyline.
        acad_Func.get_Ents_criteria_type("INSERT", ref ents_block);

        //4. выбираем все полилинии
        List<Entity> ents_pline = new List<Entity>();
        string layer1 = ent.Layer;
        acad_Func.get_Ents_criteria( layer1, ref ents_pline, true);


        //5. вычисляем
        int k = 1;
        foreach (Entity ent_pln_outer in ents_pline)//для каждой полилинии
        {
            // Entities that are not lightweight polylines are skipped and do not advance the S-k
            // numbering.
            if (ent_pln_outer is Autodesk.AutoCAD.DatabaseServices.Polyline)//если объект является полилинией
            {
                Point3d pt1pl = acad_Func.get_ent_center(ent_pln_outer);//определяем центр полилинии
                double summa = 0;
                foreach (Entity ent_blk in ents_block)//рассматривается каждый блок
                {
                    BlockReference blk = ent_blk as Autodesk.AutoCAD.DatabaseServices.BlockReference;
                    // The tag is compared in upper case, so ЭТАЖ matches any casing of that tag; a
                    // missing attribute yields an empty string.
                    string floor_s = get_attr_byName(blk, "ЭТАЖ").Trim();
                    int floor = 0;
                    // A missing or non-numeric floor leaves floor at 0. Such blocks still produce
                    // S[0] = 0 labels but add nothing to the sum.
                    try
                    {
                        floor = Int32.Parse(floor_s);
                    }
                    catch
                    {

                    }
                    DBObjectCollection procColl = new DBObjectCollection();
                    blk.Explode(procColl);

                    double area = 0;
                    bool flSection = false;
                    foreach (Autodesk.AutoCAD.DatabaseServices.DBObject obj in procColl)
                    {
                        // flSection is true when the explode gave more than two objects of any
                        // kind, and it stays false for an empty result.
                        if (procColl.Count > 2) flSection = true;
                    }
                    foreach (Autodesk.AutoCAD.DatabaseServices.DBObject obj in procColl)
                    {
                        if (obj is Autodesk.AutoCAD.DatabaseServices.Polyline)
                        {
                            Autodesk.AutoCAD.DatabaseServices.Polyline pli=obj as
                                Autodesk.AutoCAD.DatabaseServices.Polyline;
                            Point3d ptpl = acad_Func.get_ent_center(pli);//координаты полилинии
                            
                            // Each exploded polyline is tested separately, so parts of one insert
                            // can fall into different sites.
                            if(point_InPolygone(ptpl, ent_pln_outer  as Polyline)==0)
                            {
                                area = pli.Area * floor;
                                summa += area;

                                DBText txt1 = new DBText();
                                txt1.Height = 1;
                                string lbl_S = "S[" + floor + "] = ";
                                // The (>2) mark on the label shows that the source block exploded
                                // into more than two objects.
                                if (flSection) { lbl_S += " (>2)";  }
                                txt1.ColorIndex = 1;
                                txt1.TextString = lbl_S+ string.Format("{0:#0}", area);
                                txt1.Position = ptpl;
                                acad_Func.add_Ent(txt1);
                            }
                        }
                    }
                }
                if (summa > 0)//если площадь S <=0, то выводить не будем
                {
                    DBText txt = new DBText();
                    txt.Height = 3.5;
                    string nps = "S-" + k;
                    txt.ColorIndex = 3;
                    txt.TextString = string.Format("{0:#0}", summa)+"="+nps;
                    txt.Position = pt1pl;
                    acad_Func.add_Ent(txt);

                    DBText txt2 = new DBText();
                    txt2.Height = 3.5;
                    txt2.ColorIndex = 1;
                    double Q_total = (int.Parse(string.Format("{0:#0}", summa)) * 8.999999999999999e-05);
                    txt2.TextString = "Q = " + string.Format("{0:#0.0000}", Q_total)+ " Гкал*ч" + nps;
                    txt2.Position = new Point3d(pt1pl.X, pt1pl.Y - 4, 0);
                    acad_Func.add_Ent(txt2);
                }
                k++;
            }
        }
    }
    /// <summary>
    /// Returns the text of the first attribute whose upper-cased tag equals attName exactly, so
    /// attName has to be passed in upper case. An empty attName returns the first attribute. No
    /// match or a null collection gives an empty string.
    /// </summary>
    public string get_attr_byName(BlockReference blk, string attName)
    {
        //blk - блок, в котором ищем 

        AttributeCollection ac = blk.AttributeCollection;
        if (ac == null) return "";

        Document doc = Autodesk
                                .AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        Database db = doc.Database;
        using (Transaction tr = db.TransactionManager.StartTransaction())
        {
            foreach (ObjectId id in ac)
            {
                AttributeReference attRef = tr.GetObject(id, OpenMode.ForRead) as AttributeReference;
                // Returning from inside the using disposes the transaction without a commit; only
                // reads happen here, so nothing is lost.
                if (attRef.Tag.ToUpper() == attName || attName == "")
                {
                    return attRef.TextString;
                }
            }
            tr.Commit();
        }
        return "";
    }
    /// <summary>
    /// Returns 0 when the point's X and Y fall inside the polyline and -1 otherwise, including for
    /// polylines that give fewer than three vertices. Z is ignored.
    /// </summary>
    public static int point_InPolygone(Point3d p, Polyline pl)
    {
        //p - точка, которая определяется вхождением
        //pl - полилиния, в которой определяется 
        obmevel.psm_knl.psm_Kernel.piket list=acadnet_primitive_LoadCoordPolyLine2D(pl);
        // Only vertex positions are used, so arc segments are treated as straight chords.
        if(list.Count()>2 && list.InPolygon(p.X, p.Y))
            return 0;
        return -1;
    }

    /// <summary>
    /// Builds a piket chain from the polyline's 2D vertices: the first vertex becomes the head and
    /// the rest are added in order. The polyline handle is stored as its ID. A polyline with no
    /// vertices fails at the first GetPoint2dAt.
    /// </summary>
    public static obmevel.psm_knl.psm_Kernel.piket acadnet_primitive_LoadCoordPolyLine2D(Autodesk.AutoCAD.DatabaseServices.Polyline pl)
    {
        obmevel.psm_knl.psm_Kernel.piket list;

        double X = pl.GetPoint2dAt(0).X;
        int num, i;

        list = new obmevel.psm_knl.psm_Kernel.piket(X, pl.GetPoint2dAt(0).Y, null, null, null, null, "");

        num = pl.NumberOfVertices;

        // The loop starts at 1 because vertex 0 was already used to build the head.
        for( i=1;i<num;i++)
        {
            list.Add(new obmevel.psm_knl.psm_Kernel.piket(pl.GetPoint2dAt(i).X, pl.GetPoint2dAt(i).Y, null, null, null, null, ""));
        }

        list.ID=pl.Handle.ToString();

        return list;
    }
    /// <summary>
    /// Repeatedly offers connection keywords drawn from a ppu_any built for the current choice.
    /// Each real choice is written as a text line and becomes the basis of the next prompt.
    /// </summary>
    [CommandMethod("PSM_SHEMA")]
    public void acad_comm_shema()
    {
        Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        Database db = doc.Database;
        Editor ed = doc.Editor;
        //----

        
        string strP = milania.PPU_VARS.STD_PPU_NAME[0];
        milania.ppu_any ppu = new milania.ppu_any(strP);
        double Y_cur = 0;

        while (true)
        {
            PromptKeywordOptions opt = new PromptKeywordOptions("Что хотите добавить в трассу: ");

            opt.AllowNone = true;
            // Mode 2 is asked for only after the user chose Другие...; mode 1 also offers
            // Другие... as an extra keyword.
            int iloption = strP == "Другие..." ? 2 : 1;

            List<string> opp = ppu.SelectConnect(iloption);//select
            
            foreach (string s in opp)
                opt.Keywords.Add(s);
            
            if (iloption == 1)
                opt.Keywords.Add("Другие...");
            
            // The first returned option is the default, so SelectConnect has to return at least
            // one entry.
            opt.Keywords.Default = opp[0];

            PromptResult s_res = ed.GetKeywords(opt);

            if (s_res.Status != PromptStatus.OK) break;

            strP = s_res.StringResult;

            // Choosing Другие... writes nothing and keeps the current ppu; only the mode for the
            // next prompt changes.
            if (strP != "Другие...")
            {
                DBText txt1 = new DBText();
                txt1.Height = 1;
                txt1.TextString = strP;
                txt1.Position = new Point3d(0, Y_cur, 0);
                Y_cur += 2;
                acad_Func.add_Ent(txt1);

                // Texts stack at X = 0 from Y = 0 upward in steps of 2, and ppu is rebuilt so the
                // next prompt lists options for this choice.
                ppu = new milania.ppu_any(strP);
            }

            
        }

        
    }


    /// <summary>
    /// Scales each selected entity by one factor through acad_Func.SetScale_EntById.
    /// </summary>
    [CommandMethod("PSM_SCALE_MULTI_ENT")]
    public void acad_comm_ent_scale()
    {

        double val= acad_Func.get_num("Масштаб");
        // Zero, negative and unit factors end the command before any selection is made.
        if(val == 0 || val == 1 || val < 0)
        {
            return;
        }

        List<Entity> ents = get_user_ents("Укажите элемент");
        if (ents == null) return;

        foreach(Entity en in ents)
        {
            acad_Func.SetScale_EntById(en.ObjectId, val);
        }
           
    }

    /// <summary>
    /// Turns a requested length change into a scale factor for each selected line; only the first
    /// entity's type is checked.
    /// </summary>
    [CommandMethod("PSM_LINE_STR")]
    public void acad_comm_ent_str()
    {
        double val = acad_Func.get_num("Удлинить на");
        List<Entity> ents = get_user_ents("Укажите отрезок");
        if (ents == null) return;
        if(ents[0] is Line)
        {
            foreach (Entity en in ents)
            {
                var LengthOld = (en as Line).Length;
                // The factor is (L + val) / L; for example, a 10-unit line with val 5 gives 1.5,
                // so a scale of 1.5 makes it 15 units long, and a negative val shortens it.
                var LengthNew = (LengthOld + val) / LengthOld;
                acad_Func.SetScale_EntById(en.ObjectId, LengthNew);
            }
        }

        
    }



}
