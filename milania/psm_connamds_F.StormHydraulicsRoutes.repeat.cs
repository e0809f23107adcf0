/*
 * AutoCAD commands and helpers for storm-sewer hydraulic calculation and related work on the
 * project's trasses (pipe routes). The storm-calculation commands share state through
 * ManagerData_VDS: COMM_TRS_VDS_SHOW fills its trss and shems. The plan-leader, table-export and
 * recalculation methods then read those shems, so they need that command to have run first.
 * COMM_TRS_VDS_SHEMA links pipe segments to drawn basin contours, which the area step in
 * COMM_TRS_VDS_SHOW then reads. Other commands renumber well leaders, check invert drops at wells,
 * place 100 m chainage leaders, sample a polyline into a directional-drilling profile, and read
 * existing-network node data stored as XData on drawing entities.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Linq;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_acad_Global;
using psm_Kernel = obmevel.psm_knl.psm_Kernel;
using psm_Global = obmevel.psm_knl.psm_Global;
using psm_acad_Global = obmevel.psm_knl.psm_acad_Global;

using Autodesk.AutoCAD.ApplicationServices;
using System.Globalization;

using System.Resources;
using System.Management;
using System.Windows.Controls;
using System.Xml.Serialization;
using Autodesk.AutoCAD.Windows;

using psm_data_panshet;
using obmevel.bd;
using obmevel;
using Autodesk.AutoCAD.Colors;

using psm_nrm_net;
using psm_nrm_ground;

using milania;
using static milania.ManagerData_VDS;
using obmevel.psm_knl.pdc;
using obmevel_build.index;
using System.Security.Principal;
using psm_nrm_knl;
using psm_pr_data_XML;
using static psm_constructor.ResourcesData;
using psm_nrm_All_Connection;
using XSpace;

public partial class psm_connamds_F
    {
    //Ливневые сети - Гидравлический расчет
    [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_VDS_SHEMA_DIA")]
    public void COMM_TRS_VDS_SHOW()
        {
        // Collects the storm-sewer trasses and keeps only those whose peresLock is not "Да", so
        // locked routes are left out of the calculation.
        psm_Kernel.Trasses ts = (psm_Kernel.Trasses)psm_Global.psm_Vars.PrTrasses;
        List<psm_Kernel.Trassa> trss = ts.FindByType("Дождевая канализация");

        trss = trss.FindAll(x => x.peresLock != "Да");

        int mod = 1;
        if (trss == null)
            return;
        if (trss.Count == 0)
            {
            MessageBox.Show("Нет трасс водосточных сетей для гидравлического расчета");
            return;
            }

        // The calculation mode is the first character of the Q_VDS_mode setting. If that character
        // is not a digit, TryParse sets mod to 0, not the initial 1.
        int.TryParse(psm_Global.psm_Vars.psmSettings.Q_VDS_mode[0].ToString(), out mod);

        //подготовим получение данных по площади участка из бассейнов
        foreach (psm_Kernel.Trassa tr in trss)
            {
            // Basin areas are gathered for every trasse before the calculation runs, because Сalc
            // uses the basin data linked to each segment.
            milevo.acad_Func.GET_BASSEIN_AREA(tr);
            }

            {
            string s = "";

            // Order matters: init_data resets the shared manager, then trss is assigned, then Сalc
            // builds shems. The form, the plan leaders and the table export all read shems
            // afterwards.
            milania.ManagerData_VDS.init_data();

            milania.ManagerData_VDS.trss = trss;

            milania.ManagerData_VDS.Сalc(ref s, mod);

            if (milania.ManagerData_VDS.shems != null)
                {
                // One form instance is kept in psm_vars.fQ and reused, so running the command
                // again reloads the same window's tree instead of opening a new one.
                if (psm_vars.fQ == null)
                    psm_vars.fQ = new FrmQParam();

                psm_vars.fQ.loadTree(milania.ManagerData_VDS.shems);
                psm_vars.fQ.Show();
                }
            }
        }

    /// <summary>
    /// Places one multileader per flow in every calculated scheme. Each leader sits at the middle
    /// of that flow's pipe plan segment and carries the flow's Report_ML text.
    /// </summary>
    public void COMM_VDS_Q_ML_TO_PLAN() //нанести расчеты на схему
        {
        Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        if (doc == null)
            return;

        Database db = doc.Database;

        foreach (Shema_VDS shm in milania.ManagerData_VDS.shems)
            {
            if (shm == null)
                continue;

            foreach (Potok pt in shm.pots)
                {
                psm_Kernel.piket pik = pt.Mytrb.AXE.PlanSegment;

                // Min plus half the absolute difference equals the midpoint. For example, x values
                // 100 and 140 give 100 + 40/2 = 120, whichever end is larger.
                double px1 = Math.Min(pik.x, pik.GetBase().x) + (Math.Abs(pik.x - pik.GetBase().x)) / 2;
                double py1 = Math.Min(pik.y, pik.GetBase().y) + (Math.Abs(pik.y - pik.GetBase().y)) / 2;

                Point3d pos_start = new Point3d(px1, py1, 0);

                // The landing point is offset by 5 drawing units in both X and Y from the arrow
                // point, so the text sits up and to the right of the pipe.
                Point3d pos_end = new Point3d(px1 + 5, py1 + 5, 0);
                MLeader ml_new = null;
                //добавим мультивыноску с реквизитами
                milevo.acad_Func.acadnet_add_MLeader(pt.Report_ML, pos_start, pos_end, ref ml_new, db, "", null);
                if (ml_new != null)
                    {
                    ObjectId id_ml = milevo.acad_Func.add_Ent(ml_new);
                    }

                }
            }
        }
    //вывести результат расчета колодцев
    public void COMM_VDS_Q_OUT_TAB() //создать результирующую таблицу
        {
        // Builds tab-separated text so the result pastes into a spreadsheet as columns, then puts
        // it on the clipboard.
        char sep = '\t';

        string s_table = "Интервал" + sep +
            "Бассейн" + sep +
            "Площ. уч., м2 " + sep +
            "Площ. общ., м2 " + sep +
                "Ф" + sep +
                "Длина, м" + sep +
                "Матер., м" + sep +
                "Диам. вн., мм" + sep +
                "Уклон" + sep +
                "Vр, м/с" + sep +
                "t1, мин." + sep +
                "t2, мин." + sep +
                "n" + sep +
                "A" + sep +
                "Qр, л/с" + sep +
                "Qтр, л/с" + "\r\n";

        string s = "";

        foreach (Shema_VDS item in milania.ManagerData_VDS.shems)
            {
            // The header row is appended for every scheme entry, including null ones, which then
            // get no data rows. Each scheme therefore appears as its own block under its own
            // header.
            s += s_table;

            if (item == null)
                continue;

            foreach (Potok pot in item.pots)
                {
                s += pot.Report_TB;
                }
            }
        Clipboard.SetText(s);
        }
    /// <summary>
    /// Reruns EXECUTE_SHEMA on every non-null scheme already held by ManagerData_VDS. Each scheme
    /// gets a fresh error string.
    /// </summary>
    public void COMM_VDS_Q_CALC() //колодцы: пересчитать расчеты
        {
        string er;

        foreach (Shema_VDS item in ManagerData_VDS.shems)
            {
            if (item == null)
                continue;

            er = "";
            item.EXECUTE_SHEMA(ref er);
            }
        }

    //привязка участков сетей к контурам бассейнов
    [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_VDS_SHEMA_S")]
    public void COMM_TRS_VDS_SHEMA()
        {
        bool err;

        //найдем бассейн в dwg
        Autodesk.AutoCAD.DatabaseServices.Entity ent = null;
        // The user picks one basin contour only as a sample. All entities with the same DXF type
        // and layer are then treated as basin contours.
        milevo.acad_Func.get_ent("Выберите контур бассейна", out err, out ent);
        if (err == false) return;

        List<Entity> ents = new List<Entity>();
        milevo.acad_Func.get_Ents_criteria_type_layer(ent.GetRXClass().DxfName, ent.Layer, ref ents);
        if (ents.Count == 0) return;

        //выбираем ЛД
        psm_Kernel.Trasses ts = (psm_Kernel.Trasses)psm_Global.psm_Vars.PrTrasses;
        List<psm_Kernel.Trassa> trss = ts.FindByType("Дождевая канализация");

        int cnt = 0;
        // Each axis piket of a storm trasse is tested against every contour. The first contour
        // that contains the point gives its handle as the Bassein_ID of the pipe at the same
        // index, and cnt counts these matches.
        foreach (psm_Kernel.Trassa tr in trss)
            {
            tr.AXE.Reset();
            int trb = 0;
            while (tr.AXE.MoveNext())
                {
                psm_Kernel.piket pik = tr.AXE.Current;

                foreach (Entity e in ents)
                    {
                    // Each candidate entity is converted to a 2D polygon with
                    // acadnet_primitive_LoadCoordPolyLine2D, and InPolygon tests the piket's plan
                    // position against it.
                    psm_Kernel.piket p = acadnet_primitive_LoadCoordPolyLine2D(e as Polyline);

                    if (p.InPolygon(pik.x, pik.y))
                        {
                        tr.Trubs[trb].Bassein_ID = e.Handle.ToString();
                        cnt++;
                        break;
                        }
                    }
                trb++;
                }
            // The segment data of every processed trasse is saved, whether or not any of its pipes
            // matched.
            tr.SaveLocal_Data_Segments(false, false);
            }

        if (cnt > 0)
            {
            // The count is of matched pipe points, not of distinct basins. Two pipes inside the
            // same contour count twice.
            MessageBox.Show("Найдено " + cnt.ToString() + "\n элементов бассейнов для участков сетей");

            if (psm_vars.fQ != null)
                psm_vars.fQ.Show();
            }
        }
    //нанесение номеров колодцам
    [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_COL_RENAME")]
    public void COMM_COL_RENAME()
        {
        // Renumbering works only on the active trasse and only when it passes isNVK.
        psm_Kernel.Trassa ct = psm_Global.psm_Vars.ActiveTrassa;
        if (ct == null)
            return;
        if (psm_Global.psm_Vars.ActiveTrassaIndex < 0)
            return;

        if (!ct.isNVK())
            return;

        //начинать с кого номера
        int st_int = (int)milevo.acad_Func.get_num("Начать с номера");

        //найдем выноску в dwg
        bool err;
        Autodesk.AutoCAD.DatabaseServices.Entity ent_s = null;
        // The start and end leaders the user picks bound the run of leaders to renumber. Their
        // ObjectIds are compared with the leaders found along the trasse.
        milevo.acad_Func.get_ent("Укажите начальную мультивыноску", out err, out ent_s);
        if (ent_s == null)
            return;

        if (!(ent_s is MLeader))
            return;

        ObjectId id = ((DBObject)ent_s).ObjectId;


        //найдем выноску в dwg
        Autodesk.AutoCAD.DatabaseServices.Entity ent_e = null;
        milevo.acad_Func.get_ent("Укажите конечную мультивыноску", out err, out ent_e);
        if (ent_e == null)
            return;

        if (!(ent_e is MLeader))
            return;

        ObjectId id_e = ((DBObject)ent_e).ObjectId;

        bool is_reached_end = false;
        List<MLeader> mls = new List<MLeader>(); //результат

        List<Entity> ents = new List<Entity>();
        // Candidate leaders are all entities with the same DXF type and layer as the start leader.
        milevo.acad_Func.get_Ents_criteria_type_layer(ent_s.GetRXClass().DxfName, ent_s.Layer, ref ents);

        // DopuskPlanLen is the plan tolerance: a leader matches a point when both its X and Y
        // differ from that point by less than this value.
        double dop = psm_Global.psm_Vars.psmSettings.DopuskPlanLen;

        bool is_reach_start = false;

        // Pipes are walked in trasse order. A leader that matches a pipe's start point is
        // collected only after the start leader has been seen, and collection stops once the end
        // leader is collected.
        foreach (psm_Kernel.Communic trb in psm_Global.psm_Vars.ActiveTrassa.Trubs)
            {
            if (is_reached_end)
                break;

            foreach (Autodesk.AutoCAD.DatabaseServices.Entity e in ents) //по мультивыноскам названий колодцев
                {
                psm_Kernel.piket pik = trb.AXE.PlanSegment;

                Point3d point = new Point3d(0, 0, 0);

                // getPOSML supplies the leader's reference position. Leaders for which it fails
                // are skipped.
                if (!getPOSML(e as MLeader, ref point))
                    continue;

                //нашли подходящую выноску для колодца - начала выноски
                if (Math.Abs(point.X - pik.x) < dop && Math.Abs(point.Y - pik.y) < dop)
                    {
                    //запись нашли выноску
                    MLeader ml = e as MLeader;

                    if (!is_reach_start)
                        is_reach_start = id == ml.ObjectId;
                    if (is_reach_start)
                        {
                        mls.Add(ml);

                        if (!is_reached_end)
                            is_reached_end = ml.ObjectId == id_e;
                        }
                    }
                //для последнего колодца участка
                if (!is_reached_end)
                    {
                    // Only the last pipe (no next pipe) also checks its end point, GetBase, so the
                    // well at the end of the trasse can be included.
                    psm_Kernel.Communic comm_next = trb.GetNextTrb();
                    //это последний участок или последний не найденный объект потока
                    if (comm_next == null && Math.Abs(point.X - pik.GetBase().x) < dop && Math.Abs(point.Y - pik.GetBase().y) < dop)
                        {
                        MLeader ml = e as MLeader;
                        mls.Add(ml);

                        //последняя мультивыноска
                        is_reached_end = ml.ObjectId == id_e;
                        }
                    }
                }
            }
        if (mls.Count == 0)
            {
            MessageBox.Show("Элементы для изменения номеров не найдены");
            return;
            }

        // Leaders are renumbered only if the end leader was reached. Each keeps the text returned
        // by GetSubStrBeforeNumRight and gets st_int appended, rising by one per leader. For
        // example, starting at 5, three collected leaders get 5, 6 and 7 in collection order.
        if (is_reached_end)
            foreach (MLeader ml in mls)
                {
                //меняем содержимое выносок колодцев
                string s1 = ml.MText.Contents;
                string s2 = GetSubStrBeforeNumRight(s1);

                acadnet_Primitive_Mleader_SetText(ml.ObjectId, s2 + st_int.ToString(), null);

                st_int++;
                }
        }
    //назначить текст мультивыноской
    public void acadnet_Primitive_Mleader_SetText(ObjectId id, string s, Database db)
        {
        // The document lock is needed because this can be called from a modeless context. The db
        // argument may be null, in which case the active document's database is used.
        Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        if (doc == null)
            return;
        if (db == null)
            db = doc.Database;
        //блокируем документ
        using (DocumentLock dlock = doc.LockDocument())
            {
            //открываем транзакцию
            using (Autodesk.AutoCAD.DatabaseServices.Transaction tr = db.TransactionManager.StartTransaction())
                {
                try
                    {
                    MLeader ml = (MLeader)tr.GetObject(id, OpenMode.ForRead, false, true);

                    // The leader's MText is cloned, edited and assigned back. The leader is opened
                    // for read first and upgraded to write only just before the assignment.
                    MText txt = (MText)ml.MText.Clone();

                    txt.Contents = s;

                    ml.UpgradeOpen();

                    ml.MText = txt;
                    // Any exception skips Commit. Disposing an uncommitted transaction aborts it,
                    // so the leader is left unchanged and no error is shown.
                    tr.Commit();
                    }
                catch { }
                }
            }
        }

    //установка колодца на перепаде
    [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_PEREPAD_CONTROL")]
    public void COMM_PEREPAD_CONTROL()
        {
        //цикл по трассам
        string s = "";
        // Checks every gravity trasse for large invert drops at wells and copies a tab-separated
        // list of them to the clipboard.
        foreach (psm_Kernel.Trassa tr in psm_Global.psm_Vars.PrTrasses)
            {
            //если трасса самотечная
            if (tr.IsSamotek() == true)
                foreach (psm_Kernel.Communic obj in tr.Trubs)
                    {
                    psm_Kernel.Communic obj_next = obj.GetNextTrb();
                    //если не последний участок и на следующем участке начало колодец
                    if (obj_next != null)
                        {
                        // A drop is checked only where a next pipe exists and begins at a visible
                        // well.
                        if (obj_next.IsColVis(false) == true)
                            {
                            double lab_obj1 = obj.AXE.GetBase().H1.H;                    //отметка лотка первого участка
                            // innerDia is in millimetres, so dividing by 1000 gives metres before
                            // adding it to the next pipe's start level.
                            double lab_obj2 = obj_next.AXE.H1.H + obj_next.innerDia / 1000; //отметка лотка второго участка
                            double lab_dif = Math.Abs(lab_obj2 - lab_obj1);             //разница отметок
                            // Only differences strictly above 0.5 m are listed. For example,
                            // 101.30 against 100.40 + 0.30 gives 0.60 and a row is written, while
                            // exactly 0.50 is not. Each row is solution name, well number and the
                            // difference to two decimals.
                            if (lab_dif > 0.5) s += tr.SolutionName + '\t' + obj_next.dtColLeft.Col_Number + '\t' + String.Format("{0:0.00}", lab_dif) + "\r\n";
                            }
                        }


                    }
            }
        // The clipboard is set only when at least one row was produced.
        if (s != "") Clipboard.SetText(s);
        }

    //проставить пикеты на трассах
    [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_PIKET_100")]
    public void COMM_TRS_PIKET_100()
        {
        //определим трассу которая активная
        if (CONTROL_TRASSA(true) is false)
            return;

        // CONTROL_TRASSA must pass first. After that, chainage leaders are placed on every trasse
        // of the project, not only the active one.
        foreach (psm_Kernel.Trassa tr in psm_Global.psm_Vars.PrTrasses)
            {
            //найдем плиниию трассы в dwg
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Autodesk.AutoCAD.DatabaseServices.Entity ent = null;

            // The trasse axis is found in the drawing by its stored handle. Trasses whose entity
            // is not found are skipped.
            milevo.acad_Func.get_obj_ByHandle(tr.AXE.ID, doc, ref ent);
            if (ent != null)
                {
                Polyline pol = ent as Polyline;

                //---------------------расстановка пикетов-----------------------
                double dob = tr.dobavkaLEN;
                // dobavkaLEN is the chainage at the start of the polyline. cnt is the first whole
                // hundred after it, placed at distance cnt*100 - dob. For example, dob 250 gives
                // cnt 3, so the first leader is ПК3 at 50 m. dob 300 gives ПК4 at 100 m.
                int cnt = (int)Math.Truncate(dob / 100) + 1;

                acadnet_Add_laeyer("_PSM_TRS_PIKET_100");


                // The loop ends only when a step inside the try throws, for example once the
                // distance passes the polyline end. A non-polyline entity makes the first step
                // throw, so no leaders are placed on it.
                while (true)
                    {
                    try
                        {
                        double da = 5;
                        Point3d pnt =  pol.GetPointAtDist(cnt * 100 - dob);

                        MLeader ml = null;
                        milevo.acad_Func.acadnet_add_MLeader("ПК" + cnt.ToString(), new Point3d(pnt.X, pnt.Y, 0), new Point3d(pnt.X + da, pnt.Y + da, 0), ref ml, null, "", null);

                        ObjectId id_ml = milevo.acad_Func.add_Ent(ml);
                        // Every chainage leader goes onto the _PSM_TRS_PIKET_100 layer, which
                        // acadnet_Add_laeyer is asked to create beforehand.
                        milevo.acad_Func.SetLayer_ent(id_ml, "_PSM_TRS_PIKET_100");

                        cnt++;
                        }
                    catch
                        {
                        break;
                        }
                    }
                }

            }
        }

    //данные для ГНБ пром., строительства тонельным способом для пересечения
    [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_GET_PROFIL")]
    public void COMM_TRS_GET_PROFIL()
        {
        try
            {
            //определим активную трассу

            //проверим тип исходной трассы
            if (psm_Global.psm_Vars.ActiveTrassa == null)
                {
                System.Windows.Forms.MessageBox.Show("Ошибка 7 Трасса не выбрана.");
                return;
                }
            // Only a trasse flagged IsGNB is accepted. The sampled profile is handed to its
            // GET_POINTS_GNB.
            if (!psm_Global.psm_Vars.ActiveTrassa.IsGNB)
                {
                MessageBox.Show("Тип трассы должен быть ГНБ.");
                return;
                }

            Autodesk.AutoCAD.DatabaseServices.Entity ent = null;
            bool pr;
            milevo.acad_Func.get_ent("Выберите полилинию", out pr, out ent);

            Point3d PVT = new Point3d(0, 0, 0);
            if (milevo.acad_Func.get_pnt("Базовая точка", ref PVT) == false) return;

            double mrk_povr = milevo.acad_Func.get_num("Отметка земли в начале профиля");

            double msh = milevo.acad_Func.get_num("Масштаб");

            if (pr == false) return;

            if (!(ent is Polyline))
                return;

            Polyline pol = ent as Polyline;

            //---------------------задание пикетов-----------------------
            Trassa tr = new Trassa();

            // A temporary Trassa is used only as a holder for the arrPikets list of profile
            // points.
            tr.ControlSPnt = new arrPikets();

            // The sampling step is the active trasse's WorkR. Points start at distance 0 and
            // continue every step until GetPointAtDist throws, which the empty catch ends quietly.
            double trb_len = psm_Global.psm_Vars.ActiveTrassa.WorkR;

            double dist = 0;
            try
                {
                while (true)
                    {
                    Point3d pnt = pol.GetPointAtDist(dist);
                    dist += trb_len;
                    // Positions are taken relative to the base point and scaled, then ground level
                    // is added to Y. For example, pnt (120,45), base (100,40), level 150 and
                    // scale 1 give (20,155).
                    psm_Kernel.piket pik = new piket((pnt.X - PVT.X) * msh, (pnt.Y - PVT.Y) * msh + mrk_povr);
                    tr.ControlSPnt.Add(pik);
                    }
                }
            catch { }

            // The active trasse receives all points collected before the throw; the last one is
            // the final point within the polyline length.
            psm_Global.psm_Vars.ActiveTrassa.GET_POINTS_GNB(tr.ControlSPnt);

            psm_acad_Global.FUNC.FmainShow();
            }
        catch { }
        }
    //PSM_TRS_INIT
    [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_TRS_INIT")]
    public void COMM_TRS_INIT()
        {
        // The start-data form opens only after CONTROL_TRASSA(true) succeeds. It is shown
        // modeless, and a new instance is made on each run.
        if (CONTROL_TRASSA(true) is false)
            return;

        milania.FrmStartData form = new milania.FrmStartData();
        form.Show();
        }

    #region function old
    //выбор существующих колодцев
    public void COMM_EXIST_COMMS_SET(ref psm_Kernel.Communic comm)
        {
        psm_Kernel.piket p1 = null;
        Point3d point1 = new Point3d(0, 0, 0);
        // Builds a two-point pipe between two existing wells. For each end, the user picks a
        // network point and the well's label entity, whose XData supplies the node.
        bool pr = milevo.acad_Func.get_pnt("Укажите 1 точку сети", ref point1);
        if (pr == false) return;

        bool err;
        Autodesk.AutoCAD.DatabaseServices.Entity ent1 = null;

        milevo.acad_Func.get_ent("Укажите номер колодца 1 точки ", out err, out ent1);
        if (err == false) return;


        Net_Node nodPanshet1 = read_Exist_Net_GetXdata(ent1);

        if (nodPanshet1 == null)
            {
            MessageBox.Show("Ошибка 95 Данные узла не получены.");
            return;
            }

        // GetConnect is called again with the same node and point until it returns a piket. The
        // command does not continue until a connection is obtained.
        while (p1 == null)
            p1 = GetConnect(nodPanshet1, point1);

        psm_Kernel.piket p2 = null;
        Point3d point2 = new Point3d(0, 0, 0);
        pr = milevo.acad_Func.get_pnt("Укажите 2 точку сети", ref point2);
        if (pr == false) return;

        bool err2;
        Autodesk.AutoCAD.DatabaseServices.Entity ent2 = null;
        milevo.acad_Func.get_ent("Укажите номер колодца 2 точки ", out err2, out ent2);
        if (err2 == false) return;

        Net_Node nodPanshet2 = read_Exist_Net_GetXdata(ent2);

        if (nodPanshet2 == null)
            {
            MessageBox.Show("Ошибка 95 Данные узла не получены.");
            return;
            }

        while (p2 == null)
            p2 = GetConnect(nodPanshet2, point2);

        psm_Kernel.piket p;

        // p1 becomes the start of the chain and p2 is appended to it. The Communic is built from
        // p1 itself, with no copy made first.
        p = p1; p.Add(p2);
        comm = new psm_Kernel.Communic(p, false);

        // Specif and DiaS_peres both take p1.H2.H, which the inline comment treats as the first
        // pipe's diameter.
        comm.Specif = "d=" + p1.H2.H; //диаметр трубы на первом участке
        comm.DiaS_peres = p1.H2.H.ToString();
        comm.EditPikets = true;
        }

    public Net_Node GET_EXIST_NODE(string rec_node)
        {
        string s = "";
        // Expects a tab-separated record: 0 node name, 1 bottom level, 2 well-top level, 3 X, 4 Y,
        // 5 balance owner.
        string[] arr = rec_node.Split('\t');
        double h1 = -999;
        double h2 = -999;
        double dk = 0;
        double dn = 0;
        string name = "";

        // Both ',' and '.' are replaced with the current culture's decimal separator, so "12.5"
        // and "12,5" both parse under any culture.
        string sep_mark = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
        try
            {
            s = arr[0];
            double.TryParse(arr[1].Trim().Replace(",", sep_mark).Replace(".", sep_mark), out h1);
            double.TryParse(arr[2].Trim().Replace(",", sep_mark).Replace(".", sep_mark), out h2);

            // The owner name is read before the coordinates. A record with only five fields throws
            // at arr[5], leaving X and Y at 0, and a missing level stays at -999.
            name = arr[5];
            double.TryParse(arr[3].Trim().Replace(",", sep_mark).Replace(".", sep_mark), out dk);
            double.TryParse(arr[4].Trim().Replace(",", sep_mark).Replace(".", sep_mark), out dn);

            }
        catch { }


        psm_data_panshet.Net_Node nodPanshet1 = new psm_data_panshet.Net_Node(s,
                                                                new psm_data_panshet.point2d(dk, dn),  //координаты в плане
                                                                name,  //в чьем балинсе
                                                                new psm_data_panshet.descrH(h1, "дно"),   //абс. отметка в устье подключения
                                                                new psm_data_panshet.descrH(h2, "к.к."),   //абс. отметка колодца
                                                                "" //условный знак
                                                                );
        return nodPanshet1;
        }

    public Net_Node read_Exist_Net_GetXdata(Entity e)
        {
        Net_Node nodPanshet1 = null;

        object[] line_XDATA = null;
        // Reads the XData stored under "ДАННЫЕ ПО ПЛАНШЕТУ". After acadnet_load_data, element 1 is
        // the node record and element 3 holds newline-separated line records.
        acadnet_primitive_read_XdataByID(e.ObjectId, ref line_XDATA, "ДАННЫЕ ПО ПЛАНШЕТУ");

        if (line_XDATA != null)
            {
            string[] line_lines = null;
            try
                {
                line_lines = (line_XDATA[3] as string).Split(new char[] { '\n' });
                }
            catch { }
            if (line_lines != null)
                {
                for (int i = 0; i < line_lines.Length; i++)
                    {
                    try
                        {
                        string NameExistnetWater = "";

                        // Each line record is tab-separated: 0 name, 1 integer reserve diameter
                        // (stored as the X of point2d), 4 level with a comma or dot decimal, 5
                        // level description. A malformed record throws and is skipped alone.
                        string[] sl = line_lines[i].Split(new char[] { '\t' });
                        int reservDia = 0;
                        Int32.TryParse(sl[1], out reservDia);

                        // The node is created from element 1 only when the first line record is
                        // processed. If element 3 has no usable lines, the method returns null and
                        // callers report error 95.
                        if (nodPanshet1 == null)//назначение даже для первого участка
                            {//данные для назначения узла
                            nodPanshet1 = GET_EXIST_NODE(line_XDATA[1] as string);
                            }

                        if (nodPanshet1 != null)
                            //добавление к узлу

                            {
                            Net_Line line1 = new Net_Line(
                                                                        sl[0],
                                                                        new point2d(reservDia, 0),
                                                                        NameExistnetWater,
                                                                        new descrH(Convert.ToDouble(sl[4].Trim().Replace(',', '.'), CultureInfo.InvariantCulture), sl[5]),
                                                                        null //условный знак

                                                                        );
                            nodPanshet1.cAdd(line1);
                            }
                        }
                    catch { }
                    }
                }
            }

        return nodPanshet1;
        }

    /// <summary>
    /// Returns true with data filled when the entity has XData containing AppName. It returns false
    /// with no XData, when the name is absent, or on any exception.
    /// </summary>
    public bool acadnet_primitive_read_XdataByID(ObjectId id, ref object[] data, string AppName)
        {
        Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        if (doc == null)
            return false;

        Database db = doc.Database;

        using (Autodesk.AutoCAD.DatabaseServices.Transaction t = db.TransactionManager.StartTransaction())
            try
                {


                Autodesk.AutoCAD.DatabaseServices.DBObject dbobj = (Autodesk.AutoCAD.DatabaseServices.Entity)t.GetObject(id, OpenMode.ForRead, false, true);
                ResultBuffer rb = (dbobj as Autodesk.AutoCAD.DatabaseServices.Entity).XData;

                if (rb != null)
                    {
                    TypedValue[] xDataRecords = rb.AsArray();

                    if (acadnet_load_data(ref data, xDataRecords, AppName) == false)
                        {
                        t.Commit();
                        return false;
                        }

                    return true;
                    }
                else
                    {
                    t.Commit();
                    return false;
                    }
                }
            catch
                {
                t.Commit();
                return false;
                }
        }

    /// <summary>
    /// Copies XData values from the AppName entry to the end, so data[0] is the application name
    /// itself. For example, 6 values with the name at index 1 give uz_l 4 and a data array of 5
    /// holding values 1 to 5.
    /// </summary>
    public bool acadnet_load_data(ref object[] data, TypedValue[] arr, string AppName)
        {
        try
            {
            int StratPos = -1;

            // An empty AppName starts at 0, but the loop below still runs. It can move the start
            // to the first value whose text is empty.
            if (AppName == "")
                StratPos = 0;

            int i;
            for (i = 0; i < arr.Length; i++)
                {
                if (AppName == arr[i].Value.ToString())
                    {
                    StratPos = i; break;
                    }
                }

            // A name not found anywhere leaves StratPos at -1, and data is then left untouched.
            if (StratPos == -1) return false;

            int uz_l = arr.Length - 1 - StratPos; ;

            Array.Resize(ref data, uz_l + 1);
            int n = 0;

            for (i = StratPos; i < arr.Length; i++)
                {
                data[n] = arr[i].Value;

                n++;
                }

            return true;
            }
        catch
            {
            return false;
            }
        }

    #endregion


    //если строка число
    public static bool IsNumeric(string s)
        {
        double n;
        // Parses with the current culture, so which characters count as numeric follows the user's
        // number settings.
        return double.TryParse(s, out n);
        }
    //поиск диаметра в тексте
    public int findDia(string txt)
        {
        // Upper-casing and removing spaces makes "d = 315" and "D=315" both match "D=". Text
        // without "D=" returns the default of 200.
        txt = txt.ToUpper().Replace(" ", "");

        string nmd = "D=";
        if (txt.IndexOf(nmd) == -1)
            return 200;

        // Splitting from the first "D=" on '=' leaves the digits after it in s[1]. For example,
        // "ТРУБАD=315ММ" gives "315ММ"; reading stops at the first non-digit, which yields 315.
        string[] s = txt.Substring(txt.IndexOf(nmd)).Split('=');

        string nmd2 = "";

        for (int i = 1; i < s.Length; i++)
            {
            try
                {
                foreach (char c in s[i])
                    {
                    if (!IsNumeric(c.ToString()))
                        break;

                    nmd2 += c;
                    }

                // If no digit follows an '=', Convert.ToInt32 of the empty string throws and the
                // next part is tried. When every part fails, 200 is returned.
                return Convert.ToInt32(nmd2);
                }
            catch { }
            }

        return 200;
        }

    [Autodesk.AutoCAD.Runtime.CommandMethod("PSM_FIND_DIA")]
    public void COMM_TEST_DIA()
        {
        // A test loop: each picked leader's plain text and the diameter found in it are shown. The
        // loop ends when a pick fails or the picked entity is not a multileader.
        while (true)
            {
            //найдем выноску в dwg
            bool err;
            Autodesk.AutoCAD.DatabaseServices.Entity ent = null;
            milevo.acad_Func.get_ent("Укажите выноску", out err, out ent);

            if (err == false) return;

            if (!(ent is MLeader))
                return;

            MLeader ml = ent as MLeader;
            // MText.Text gives the text without formatting codes, so codes in Contents do not
            // interfere with finding "D=".
            string s = ml.MText.Text;

            MessageBox.Show(s + '\n' + findDia(s).ToString());
            }
        }
    }
