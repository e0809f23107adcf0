using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;


using milevo;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;

using cartogramma_Earth_AutoCAD;
using colodec_table;


public partial class psm_connamds_F
{

    //расчет глубин заложения колодцев 
    [CommandMethod("PSM_TXT_DIF")]
    public void PSM_RAZ_TXT ()
    {
        // Repeats until a pick is cancelled, a picked object is not a text, or its text does not
        // parse as a number.
        while (true)
        {
            //выбор отметки НЗС ( отметки нивилира)
            double otm_nzs = 0;

            //выбор поверху трубы ( планового положения трубы) относительно земли
            double otm_dzs = 0;

            //выбор значения в колодце
            double dif = 0;

            Entity ent = null;

            if (!getText("Укажите отметку земли", ref otm_nzs, out ent))
                return;

            if (!getText("Укажите отметку сети", ref otm_dzs, out ent))
                return;

            //выбор данных по разнице отметок
            if (!getText("Укажите текст глубины", ref dif, out ent))
                return;

            // ent holds the last pick, the depth text, because each getText call overwrites it.
            if (!(ent is DBText))
                return;


            // Depth is ground minus network elevation rounded to 0.01, e.g. 152.37 − 150.12 =
            // 2.25.
            double d = System.Math.Round(otm_nzs - otm_dzs, 2);

            // Exact comparison is used, so the label must already hold the rounded value.
            if (d != dif)
            {
                // If the values differ, the label is rewritten with a comma decimal. If they
                // match, "" keeps the text and only recolours it to 3.
                SetText((ent as DBText), System.Math.Round(otm_nzs - otm_dzs, 2).ToString().Replace(".", ","));
            }
            else
            {
                //замена на пустую отметку
                SetText((ent as DBText), "", 3);
            }

            
        }

    }


    [CommandMethod("PSM_TXT_OTM")]
    //ставит отметку трубы КК
    public void PSM_TXT_OTM ()
    {
        while (true)
        {
            //выбор отметки НЗС ( отметки нивилира)
            double otm_nzs = 0;

            //выбор поверху трубы ( планового положения трубы) относительно земли
            double otm_dzs = 0;

            //выбор глубины
            double d_col = 0;

            Entity ent = null;
            Entity ent_set = null;

            if (!getText("Укажите текст глубины", ref d_col, out ent)) //выбор данных по глубине
                return;
            
            // ent_set, the network elevation text, is the one rewritten. ent is reused for the
            // ground pick.
            if (!getText("Укажите отметку сети", ref otm_dzs, out ent_set)) //выбор данных по отметке дна сети
                return;

            //выбор значения отметок земли
            if (!getText("Укажите отметку земли", ref otm_nzs, out ent))
                return;

            if (!(ent_set is DBText))
                return;


            double d = System.Math.Round(otm_nzs - otm_dzs, 2);

            if (d != d_col)
            {
                // Network elevation is recomputed as ground minus depth, e.g. 152.37 − 2.25 gives
                // "150,12". "##0.00" keeps two decimals.
                SetText((ent_set as DBText), string.Format("{0:##0.00}", System.Math.Round(otm_nzs - d_col, 2)).Replace(".", ","));
            }
            else
            {
                //замена на пустую отметку
                SetText((ent_set as DBText), "", 3);
            }
        }
    }

    public void SetText(DBText txt, string s, int color = -2)
    {
        // Any failure is swallowed and the drawing is left as it was at that point.
        try
        {
            // The text is replaced by a clone with a new ObjectId. The clone is added before the
            // original is erased, so a failed add leaves the original in place.
            DBText cloned_dtxt = (DBText)txt.Clone();
            if (cloned_dtxt != null)
            {
                // An empty string keeps the current text and −2 keeps the current colour. Callers
                // pass "" with colour 3 to mark a checked value.
                if (s != "")
                    cloned_dtxt.TextString = s;
                if (color != -2)
                    cloned_dtxt.ColorIndex = color;

                acad_Func.add_Ent(cloned_dtxt);
                acad_Func.delete_EntById(txt.ObjectId);
            }

        }
        catch { }
        }


    //функция выбора текстового поля  и перевода его в число
    public bool getText(string msg, ref double v, out Entity ent)
    {
        bool ok = false;

        acad_Func.get_ent(msg, out ok, out ent);

        if (!ok)
            return false;

        // Commas are swapped for the current culture separator so TryParse reads "2,25" under any
        // regional setting.
        var c = System.Globalization.NumberFormatInfo.CurrentInfo;
        var separorator = c.NumberDecimalSeparator;

        if (!(ent is DBText))
            return false;

        var text = (ent as DBText).TextString.ToUpper();

        string txt = "_";

        // Without "ЛОТ." only the text before the first '(' is used, so "2,25(1)" gives "2,25".
        if(text.IndexOf("ЛОТ.") == -1) //без специалнолнй таблицы
        {
            txt = text.Split(new char[] { '(' })[0].Replace(",", separorator);
        }
        else
        {
            try
            {
                // With "ЛОТ." the number is taken after the last dot, so "ЛОТ. 150,12" gives
                // "150,12".
                var strs = text.Split(new char[] { '.' });
                txt = strs[strs.Length - 1].Trim().Replace(",", separorator);
            }
            catch
            {
                return false;
            }
        }

        // Returns false on unparsable text. The command loops then end.
        return double.TryParse(txt.Trim(), out v);
    }

#if PSM_REPEAT // repeated in psm_connamds_F.StormHydraulics.cs, whose fuller copy is built
    //checking method intersert rectangle
    [CommandMethod("PSM_TEST_RECT_INTERSECT")]
    public void COMM_TEST_INSERTSECT_RTECT()
    {
        int num_rects = 1000;
        List<RectangleF> rects = new List<RectangleF>();
        Random rand = new Random();

        int xbase = -1000;
        int ybase = -1000;
        int wz = 20000;
        int maxWidth = 400;
        int minWidth = 50;
        
        for (int i = 0; i < num_rects; i++)
        {
            // Origins fall in [−1000, 19000).
            float x_ = xbase + (rand.Next(wz));
            float y_ = ybase + (rand.Next(wz));

            // Next(350) gives 0..349, so sides are 50..399.
            RectangleF rect = new RectangleF(x_, y_, (minWidth + (rand.Next(maxWidth - minWidth))), (minWidth + (rand.Next(maxWidth - minWidth))));

            rects.Add(rect);
        }

        int active_index = 80;
        RectangleF ActiveRect = rects[active_index];
        // The active rectangle intersects itself, so it is in this list.
        List<RectangleF> intersects = rects.FindAll(x => x.IntersectsWith(ActiveRect));

        //draw all rectangles
        List<Entity> ents = new List<Entity>();
        int ii = 0;
        foreach (RectangleF rect in rects)
        {
            Polyline pl = new Polyline();
            pl.AddVertexAt(0, new Point2d(rect.X, rect.Y), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d(rect.X + rect.Width, rect.Y), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d((rect.X + rect.Width), (rect.Y - rect.Height)), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d(rect.X, (rect.Y - rect.Height)), 0, 0, 0);
            pl.Closed = true;

            if (active_index==ii)
            {
                pl.LineWeight = LineWeight.LineWeight040;
                pl.ColorIndex = 3;
            }
            

            ents.Add(pl);
            ii++;
        }

        acad_Func.add_Ents(ents);

        //draw itersects
        ents.Clear();

        try
        {
            // Drops the active rectangle so only the others are drawn in red.
            intersects.Remove(rects[80]);
        }
        catch { }

        foreach (RectangleF rect in intersects)
        {
            Polyline pl = new Polyline();
            pl.AddVertexAt(0, new Point2d(rect.X, rect.Y), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d(rect.X + rect.Width, rect.Y), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d((rect.X + rect.Width), (rect.Y - rect.Height)), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d(rect.X, (rect.Y - rect.Height)), 0, 0, 0);
            pl.Closed = true;
            pl.ColorIndex = 1;
            pl.LineWeight = LineWeight.LineWeight040;

            ents.Add(pl);
        }

        acad_Func.add_Ents(ents);
    }
#endif

    [CommandMethod("PSM_PZM")]
    public void PSM_CARTOGRAMMA ()
    {

        try
        {
            comcarta();
        }
        catch(System.Exception e) { MessageBox.Show("Ошибка 193 " + e.Message); }
    }

#if PSM_REPEAT // repeated in psm_connamds_F.StormHydraulics.cs, whose fuller copy is built
    [CommandMethod("PSM_TK_DIA")]
    public void PSM_TK_DIA()
    {
        // Each call replaces the shared table set.
        StaticBase.mt = new mgdTabs();
        FrmTabConstr frm = new FrmTabConstr();


        if (StaticBase.mt.Tabs != null)
            foreach (TabShapka ts in StaticBase.mt.Tabs)
                frm.L_tabs.Items.Add(ts.root.Hdata.Data());


        frm.ShowDialog();
    }
#endif


    public int Max_Connects_Col(List<DataColdec> cols)
    {
        int diaUse = 3;
        int ret = 0;
        foreach (var c in cols)
        {
            List<InfoConn> cn = new List<InfoConn>();
            psm_connector_nodes.GetDiaConnAll(c, ref cn, diaUse);
            ret = System.Math.Max(ret, cn.Count);
        }


        return ret;
    }

    public void PSM_COL_DRAW_TEBLE(bool isDk, bool isMg)
    {
        Trasses trs = psm_Global.psm_Vars.PrTrasses;
        trs.GET_DATABASE_COLODEC_ALL();

        List<DataColdec> ret = trs.SELECT_DATABASE_COLODEC("Дождевая канализация", isDk, isMg);

        mgdTabs mt = new mgdTabs();

        // One less than the largest connection count; an empty list gives −1.
        int maxConnect = Max_Connects_Col(ret) -1;

        TabShapka ts = mt.MOSVODOSTOK(ret, maxConnect);

        mt.Tabs.Add(ts);

        //выбор точки для размещения
        Point3d stP = new Point3d(0, 0, 0);

        // The table is built only after a point is picked. Cancelling leaves the drawing
        // unchanged.
        bool ok = acad_Func.get_pnt("Укажите точку размещения таблицы", ref stP);

        if (!ok)
            return;

        Entity ent = ts.CraeteTable(ret, stP);

        acad_Func.add_Ent(ent);

    }

    //расставить условный горизонт трасс ( костыль) 
    [CommandMethod("PSM_TRS_SET_HORIZ")]
    public void COMM_TRS_SET_UGOR()
    {
        Trasses tr = obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses;
        if (tr == null)
            return;


        double h = 0;
        // The same horizon is applied to every trassa, each saved separately.
        PromptStatus typ_h = acad_Func.get_num_2023("условный горизонт", ref h);
        if (typ_h == PromptStatus.OK)
            foreach (Trassa t in tr)
            {
                t.SetUgor(h);
                t.SaveLocal_MainData();
            }

    }

    //Установить материал труб ПЭ для блоков кабельной канализации
    [CommandMethod("PSM_TRS_SET_MATER_ALL")]
    public void COMM_TRS_SET_MATER_ALL()
    {
        Trasses tr = obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses;
        if (tr == null)
            return;

        foreach (Trassa t in tr)
        {
            // Only cable canal block trassas are changed and saved.
            if (t.isBlockKabKanaliz())
            {
                foreach (Communic cm in t.Trubs)
                {
                    cm.Mater = "Трубы ПЭ";
                }
                t.SaveLocal_Data_Segments();
            }
        }
    }

    //Расставляет горизонтальный масштаб трасс
    [CommandMethod("PSM_TRS_SET_SCALE_X")]
    public void COMM_TRS_SET_SACLE_X_ALL()
    {
        Trasses tr = obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses;
        if (tr == null)
            return;

        double h = 0;
        PromptStatus typ_h = acad_Func.get_num_2023("гор. мастштаб", ref h);

        string errs = "Не устновлены горизонтальные масштабы для трасс:" + '\n';
        string errs_name = "";

        if (typ_h == PromptStatus.OK)
        {
            // Only these scales are accepted. Any other number changes nothing and shows no
            // message.
            if (h == 200 || h == 500 || h == 1000 || h == 2000 || h == 100 || h == 5000)
                foreach (Trassa t in tr)
                {
                    // A trassa that fails to save is listed and the rest are still processed.
                    try
                    {
                        t.masx = h.ToString();
                        t.SaveLocal_MainData();
                    }
                    catch { errs_name += t.SolutionName + '\n'; }
                }
        }

        if (errs_name != "")
            MessageBox.Show(errs + errs_name);

    }

    //Рассчитывает объемы всех бетонных лотков в проекте по трассам в формате XLS
    [CommandMethod ("PSM_TRS_V_LOTOK")]
	public void COMM_TRS_V_LOTOK()
    {

        // Tab-separated rows with comma decimals so the clipboard pastes straight into a
        // spreadsheet.
        string txt = "линейка" + '\t' + "бетон, м3" + '\t' + "щебень, м3" + '\t' + "сух. смесь, м3" + '\t' + "гидроизол., м2" + "\r\n";

        Trasses tr = obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses;
        DataMareialLotok total = new DataMareialLotok();

        foreach(Trassa t in tr)
        {
            if(t.IsSamotek() ) //самотечные трассы
            {
                DataMareialLotok data_seg = new DataMareialLotok();
                foreach(Communic cm in t.Trubs)
                {
                    DataMareialLotok datad = cm.LotokMaterial();
                    // Pipes with no concrete are left out of the sums.
                    if (datad.v_beton > 0)
                        data_seg.Add(datad);
                }

                // Only trassas with concrete get a row, but every gravity trassa is added to the
                // total.
                if(data_seg.v_beton > 0)
                {
                    txt += "" + t.SolutionName + '\t' + data_seg.BETON_ALL().ToString().Replace(".", ",") + '\t' + data_seg.SHEBEN_ALL().ToString().Replace(".", ",") + '\t' + data_seg.v_suhsms.ToString().Replace(".", ",")  +'\t' + data_seg.s_bimtum.ToString().Replace(".", ","  )+ "\r\n"; 
                }

                total.Add(data_seg);
            }
        }

        txt += "" + "для ВОР: "  + '\t' + total.BETON_ALL().ToString().Replace(".", ",") + '\t' + total.SHEBEN_ALL().ToString().Replace(".", ",") + '\t' + total.v_suhsms.ToString().Replace(".", ",") + '\t' + total.s_bimtum.ToString().Replace(".", ",") + "\r\n";
        // Same as the previous row except the last column holds mass instead of area.
        txt += "" + "для спецификации: " + '\t' + total.BETON_ALL().ToString().Replace(".", ",") + '\t' + total.SHEBEN_ALL().ToString().Replace(".", ",") + '\t' + total.v_suhsms.ToString().Replace(".", ",") + '\t' + total.MASSA_BUTUM().ToString().Replace(".", ",") + "\r\n";

        // Always true because of the header.
        if (txt != "")
        {
            Clipboard.SetText(txt);
            MessageBox.Show("Отчёт по объёмам лотков копирован в буфер обмена!");
        }

    }

    //извлечь все коммуникации из трасс 
    public List<Communic> getAllCommnucs(List<Trassa> trss)
    {
        List<Communic> ret = new List<Communic>();
        
        foreach(Trassa t in trss)
            if(t!=null)
                foreach(Communic c in t.Trubs)
                {
                    ret.Add(c);
                }

        return ret;
    }


    [CommandMethod("PSM_GET_TRUSTEDPATHS")]
    //Получение списка доверенных путей AutoCAD
    public void COMM_GET_TRUSTED ()
    {
        MessageBox.Show("Получение списка доверенных метоположений AutoCAD: " + '\n' + 
            Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("TRUSTEDPATHS").ToString().Replace(";", "\r\n"));
    }

    public void COMM_SET_TRUSTED(bool show)
    {
        // Upper case makes the IndexOf check case-insensitive, and the variable is written back in
        // upper case. Any entry that contains a path counts as present.
        var var = Autodesk.AutoCAD.ApplicationServices.Core.Application.GetSystemVariable("TRUSTEDPATHS").ToString().ToUpper();
        string p = psm_function_system._sys_GetAppPathWork(true).ToUpper();
        string s0 = p + @"\AC_LOADER";
        string s1 = p + @"\MLOCAL\AC";

        List<string> check = new List<string> { s0, s1 };

        // An empty variable gets both paths. Otherwise only missing ones are appended.
        bool update = var.Length == 0;

        //настройка путей, если не пуст переменная
        if (!update)
            foreach (string s in check)
            {
                if (var.IndexOf(s) == -1)
                {
                    var = var + ";" + s;
                    update = true;
                }
            }
        else
        {
            foreach (string s in check)
            {
                var = var + ";" + s;
            }
        }

        if (update)
        {
            Autodesk.AutoCAD.ApplicationServices.Core.Application.SetSystemVariable("TRUSTEDPATHS", var);

            if (show)
                COMM_GET_TRUSTED();
        }
        else 
            if(show)
                MessageBox.Show("Пути для программы Профиль были ранее добавлены");

    }

    public void acadnet_Primitive_Rotate_ByRefEnt(Entity ent,  double angRad, Point3d basePnt)
    {
        // Rotation about the Z axis through basePnt; a positive angle turns counterclockwise.
        ent.TransformBy(Matrix3d.Rotation(angRad, Vector3d.ZAxis, basePnt));
    }

    //нарезает на сетку 20*20 метров
    [CommandMethod("PSM_CART")]
    public void comcarta()
    {
        //Выбор указанного контура участка работ
        bool ok = false;
        Entity ent = null;
        Point3d stP = new Point3d(0, 0, 0); //сетка будет пристыкована с левым нижним углом прямоугольника
        Point3d stP2 = new Point3d(0, 0, 0); //точка направления вертикали сетки

        Cartogramma cartogrm;


        acad_Func.get_ent("Укажите контур границы работ", out ok, out ent);
        if (!ok)
            return;
        if (!(ent is Polyline))
            return;

        if (!acad_Func.get_pnt("Укажите базовую точку", ref stP))
        {
            return;
        }

        if (!acad_Func.get_pnt("Укажите точку для направления вертикали сетки", ref stP2))
        {
            return;
        }

        // Angle that turns the base→direction vector onto +Y: angRad = π/2 − its heading. A
        // direction due east (atan2 = 0) gives π/2, a 90° counterclockwise turn.
        double angRad = (0.5 * Math.PI) - Math.Atan2(stP2.Y - stP.Y, stP2.X - stP.X) ;

        cartogrm = new Cartogramma((ent as Polyline), 20);

        // The clone is rotated only to measure extents in the grid frame. The picked outline is
        // not moved.
        Entity bd = (ent.Clone() as Entity); //клонирования объекта для работы с ним


        acadnet_Primitive_Rotate_ByRefEnt(bd, angRad, stP);
        
        Extents3d ext = bd.GeometricExtents;

        // Cells needed on each side of the base point; truncate plus one covers the last partial
        // cell, e.g. 45 m left with 20 m cells gives 2 + 1 = 3.
        int num_x_left = (int)Math.Truncate((stP.X - ext.MinPoint.X) / cartogrm.Size) + 1;
        int num_x_right = (int)Math.Truncate((ext.MaxPoint.X - stP.X) / cartogrm.Size) + 1;
        int num_y_down = (int)Math.Truncate((stP.Y - ext.MinPoint.Y) / cartogrm.Size) + 1;
        int num_y_up = (int)Math.Truncate((ext.MaxPoint.Y - stP.Y) / cartogrm.Size) + 1;

        // The outline region is built once and reused for every cell.
        Autodesk.AutoCAD.DatabaseServices.Region zReg = acadfunc.Polyline_To_Region(cartogrm.zastr);

        //массив объектов фигур - ячеек сетки
        cartogrm.figuras = new Figura[num_x_left+num_x_right,num_y_up+num_y_down];
        for (int x = 0; x < num_x_left + num_x_right; x++)
        {
            for (int y = 0; y < num_y_up + num_y_down; y++)
            {
                // Cells are laid out in the rotated frame and turned back by −angRad before
                // drawing. Index 0 is the leftmost column and bottom row, num_x_left cells left of
                // the base point.
                double x1 = stP.X + ((x - num_x_left) * cartogrm.Size);
                double y1 = stP.Y + ((y - num_y_down) * cartogrm.Size);

                //Точка сетки обходим
                Point2d point = new Point2d(x1,  y1);


                //получили координаты отдельной фигуры (ячейки) сетки

                Figura fgr = new Figura(point, cartogrm);
                //подложка из фигуры - ячейки сетки
                acadnet_Primitive_Rotate_ByRefEnt(fgr.qu, -angRad, stP);
                // Each cell is added to the drawing before its region is taken.
                acad_Func.add_Ent(fgr.qu);

                //получение региона из фигуры (ячейки) сетки
                Autodesk.AutoCAD.DatabaseServices.Region fReg = acadfunc.Polyline_To_Region(fgr.qu);


                acadfunc.BoolSubstrackt(zReg, fReg, fgr);


                //поиск отметок   добавление отметки с расчетом 
                fgr.GET_OTMETKY();


                //сохранение ячейки
                cartogrm.figuras[x, y] = fgr;
            }
                
        }
        try
        {
          cartogrm.acadReport( -angRad, stP);
        }
        catch(System.Exception e)
        {
            MessageBox.Show(e.Message);
        }
        if (cartogrm != null)
        {
            GC.SuppressFinalize(cartogrm);
        }
    }


    [CommandMethod("PSM_SET_TRUSTEDPATHS")]
    public void COMM_SET_TRUSTED_SHOW()
    {
        COMM_SET_TRUSTED(true);
    }

    [CommandMethod("PSM_SET_TRUSTEDPATHS_HIDE")]
    public void COMM_SET_TRUSTED ()
    {
        COMM_SET_TRUSTED(false);
    }

    //расставляет диаметр колодцев для гидравлика ВОДОСТОК
    [CommandMethod("PSM_TRS_VDS_SET_DIA_COL")]
    public void COMM_TRS_VDS_SET_COL_DIA()
    {
        Trasses tr = obmevel.psm_knl.psm_Global.psm_Vars.PrTrasses;
        List<Trassa> tra = tr.FindByType("Дождевая канализация");
        // Trassas with peresLock "Да" are left untouched.
        tra = tra.FindAll(x => x.peresLock != "Да");

        if (tra == null)
            return;

        if (tra.Count == 0)
        {
            MessageBox.Show("Нет трасс водосточных сетей для гидравлического расчета");
            return;
        }

        //извлекаем все коммуникации из трасс
        List<Communic> cmms = getAllCommnucs(tra);
        foreach (Trassa t in tra)
        {
            // A single-pipe trassa gets only its end well, and only when that well is visible.
            if (t.Trubs.Count == 1)
            {
                if (t.Trubs[0].IsColVis(true))
                {
                    Communic cm = t.Trubs[0];
                    SelectTypeCol(ref cm, false, true, ref cmms);
                }
            }
            else
                for (int i = 0; i < t.Trubs.Count; i++)
                {
                    Communic cm = t.Trubs[i];

                    // The start wells of pipes that have a previous pipe are set, and the last
                    // pipe's end well through asRight.
                    SelectTypeCol(ref cm, false, i == t.Trubs.Count - 1,  ref cmms);
                }
            t.SaveLocal_Data_Segments();
        }

    }



    public int GetMaxDaimNode(List<Communic> cmms, piket pos)
    {
        //должны совпадать начала и концы труб
        //pos - положение узла на трассе
        List<Communic> cmms_bypos = cmms.FindAll(x => x.AXE.PlanSegment.PntEqual2D(pos) || x.AXE.PlanSegment.GetBase().PntEqual2D(pos));

        if (cmms_bypos == null)
            return 0;

        // Returns 0 when no pipe meets the node, so no well type is set.
        int ret = 0;
        foreach(Communic c in cmms_bypos)
        {
            ret = Math.Max(ret, c.GetProjectDia(false));
        }

        return ret;
    }

    //подбор типа колодцев по максимальному диаметру в узле
    public void SelectTypeCol(ref Communic trb, bool IsFirst, bool asRight , ref List<Communic> cmms)
    {
        if (asRight && trb.IsColVis(true) && trb.GetNextTrb() == null)
        {
            double colR = 0;
            int layer = 5;

            int maxDia = GetMaxDaimNode(cmms, trb.AXE.PlanSegment.GetBase());
            //защиты от дурака
            if (maxDia >= 600 && maxDia <= 800)
            {
                colR = 0.75;
                trb.dtColRight.typeCol_ = "ДКСУ-4";
            }


            if (maxDia > 800)
            {
                layer = 1;
                colR = 1;
                trb.dtColRight.typeCol_ = "ДКСУ-6";
            }

            if (colR > 0)
            {
                // The end well sits at GetBase(). The start-well branches use the segment's own x,
                // y.
                Point3d cntr = new Point3d(trb.AXE.PlanSegment.GetBase().x, trb.AXE.PlanSegment.GetBase().y, 0);
                Circle cols = new Circle(cntr, Vector3d.ZAxis, colR);

                cols.ColorIndex = layer;
                cols.LineWeight = LineWeight.LineWeight040;

                acad_Func.add_Ent(cols);
            }
        }


        // The start of the first pipe is handled only when IsFirst is set.
        if (IsFirst && trb.GetPrevTrb() == null && trb.IsColVis(false))
        {
            double colR = 0;
            int layer = 5;

            int maxDia = GetMaxDaimNode(cmms, trb.AXE.PlanSegment);
            //защиты от дурака
                if (maxDia >= 600 && maxDia <= 800)
                {
                    colR = 0.75;
                    trb.dtColLeft.typeCol_ = "ДКСУ-4";
                }
                if (maxDia > 800)
                {
                    layer = 1;
                    colR = 1;
                    trb.dtColLeft.typeCol_ = "ДКСУ-6";
                }
                if (colR > 0)
                {
                    Point3d cntr = new Point3d(trb.AXE.PlanSegment.x, trb.AXE.PlanSegment.y, 0);
                    Circle cols = new Circle(cntr, Vector3d.ZAxis, colR);

                    cols.ColorIndex = layer;
                    cols.LineWeight = LineWeight.LineWeight040;

                    acad_Func.add_Ent(cols);
                }

        }
        

        if (trb.IsColVis(false) && trb.GetPrevTrb() != null)
        {
            double colR = 0;
            int layer = 5;

            int maxDia = GetMaxDaimNode(cmms, trb.AXE.PlanSegment);
            //защиты от дурака
            if (maxDia >= 600 && maxDia <= 800)
            {
                colR = 0.75;
                trb.dtColLeft.typeCol_ = "ДКСУ-4";
            }


            if (maxDia > 800)
            {
                layer = 1;
                colR = 1;
                trb.dtColLeft.typeCol_ = "ДКСУ-6";
            }
  
            if (colR > 0)
            {
                Point3d cntr = new Point3d(trb.AXE.PlanSegment.x, trb.AXE.PlanSegment.y, 0);
                Circle cols = new Circle(cntr, Vector3d.ZAxis, colR);

                cols.ColorIndex = layer;
                cols.LineWeight = LineWeight.LineWeight040;

                acad_Func.add_Ent(cols);
            }
        }
    }

}
