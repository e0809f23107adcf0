/*
 * Connects multileaders in the drawing with the plan points of route pipes. Its commands write
 * chainage text into leaders, copy well numbers from leaders into the pipes' well data or node
 * names, and copy a tab-separated well table to the clipboard. Two more commands rescale
 * single-pipe route polylines and stretch a selection along X. A leader belongs to a point when
 * both coordinate differences are within psmSettings.DopuskPlanLen. Each route is walked pipe by
 * pipe: every pipe's PlanSegment is its start point, and the last pipe's GetBase() is the route's
 * end point. Routes come from psm_Vars, either ActiveTrassa or PrTrasses.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.ApplicationServices.Core;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Runtime;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;

using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_Global;
using milevo;


using milania;

using System.Windows.Forms;

public partial class psm_connamds_F
{
    /// <summary>
    /// Изменяет мультивыноски трасс в соответствии с пикетажом
    /// </summary>
    public void COMM_TRASSA_PIKET_ML_EDIT()
    {
        // Declared outside the try so that the report after the catch still shows how many leaders
        // were edited, even when an exception stopped the loop partway.
        int idreplace = 0;
        try
        {

            // A null leader list ends the command without any message.
            List<Autodesk.AutoCAD.DatabaseServices.Entity> ents = getMLS();
            if (ents == null)
            {
                return;
            }
            // Returning here means the report below never reads SolutionName from a null route.
            if (psm_Vars.ActiveTrassa == null)
            {
                return;
            }

            // The single active route is wrapped in a Trasses so the loop below walks it like a
            // route list.
            Trasses tr = new Trasses();
            tr.Add(psm_Vars.ActiveTrassa);

            // A leader matches a point when both |dx| and |dy| are within this value, so the match
            // area is a square, not a circle.
            double min_dr = psm_Vars.psmSettings.DopuskPlanLen;

            List<posML> enlist = new List<posML>();


            // Only leaders that IsValidDML accepts enter enlist, as posML entries with the
            // position, id and text used below.
            foreach (var item in ents)
            {
                posML ret = null;
                if (IsValidDML(ref ret, item as Autodesk.AutoCAD.DatabaseServices.MLeader))
                {
                    enlist.Add(ret);
                }
            }
            foreach (Trassa item in tr)
            {
                if (item == null)
                {
                    continue;
                }
                // Passed by ref to str_Plan_Ugol, so each call may advance it and the pipe order
                // decides the numbering; it starts one past Start_Num_Ugol.
                int cd = item.Start_Num_Ugol + 1;
                // Routes whose peresLock is "Да" are skipped, and their leaders are left
                // untouched.
                if (item.peresLock == "Да")
                {
                    continue;
                }

                // Running chainage, starting at the route's dobavkaLEN offset; at each pipe it
                // holds the length up to that pipe's start.
                double len = item.dobavkaLEN;
                foreach (Communic c in item.Trubs)
                {
                    // Length of this pipe; it is added to len only after the PlanSegment check, so
                    // a pipe without a plan point adds nothing to the running chainage.
                    double k1 = item.LEN_T1_T2(c, c);
                    piket ptb = c.AXE.PlanSegment;
                    if (ptb == null)
                    {
                        continue;
                    }

                    posML pp = GET_MLEADER(ptb, enlist, min_dr);
                    if (pp != null)
                    {
                        string newtxt = psm_User.functions.get_StandartPikNum_ByLen(item, "", len, false, 0, false);
                        // If the pipe yields a heading, the leader gets the heading on its first
                        // line and the chainage on the second.
                        string headtxt = c.str_Plan_Ugol(ref cd);
                        if (headtxt != "")
                        {
                            newtxt = headtxt + '\n' + newtxt;
                        }
                        if (acadnet_MLeader_Edit_text(newtxt, pp.id))
                        {
                            // An edited leader is removed from enlist so a nearby later point
                            // cannot match and overwrite it; a failed edit leaves it available.
                            enlist.Remove(pp);
                            idreplace++;
                        }
                    }
                    // After this addition, len is the chainage at the end of the pipe, which is
                    // also where the next pipe starts.
                    len += k1;
                    // The last pipe's end point also gets its leader, with the full route length
                    // and no heading line.
                    if (c.GetNextTrb(1) == null)
                    {
                        posML pp2 = GET_MLEADER(ptb.GetBase(), enlist, min_dr);
                        if (pp2 != null)
                        {
                            string newtxt = psm_User.functions.get_StandartPikNum_ByLen(item, "", len, false, 0, false);


                            if (acadnet_MLeader_Edit_text(newtxt, pp2.id))
                            {
                                idreplace++;
                                enlist.Remove(pp2);
                            }
                        }
                    }
                }
            }
        }
        catch
        {

        }
        if (idreplace > 0)
        {
            MessageBox.Show("Изменено " + idreplace.ToString() + " мультивыносок для трассы " + '\r' + '\n' + psm_Vars.ActiveTrassa.SolutionName);
        }
        else
        {
            MessageBox.Show("Мультивыноски не были изменены");
        }
    }
    /// <summary>
    /// Thin wrapper that swaps the argument order and returns the helper's success flag.
    /// </summary>
    public bool acadnet_MLeader_Edit_text(string txt, Autodesk.AutoCAD.DatabaseServices.ObjectId idML)
    {
        return milevo.acad_Func.acadnet_MLeader_Edit_Text_ByID(idML, txt);
    }
    /// <summary>
    /// Проставляет мультивыноскам номера колодцев
    /// </summary>
    public void COL_FND_NUMCOL_TRASSA_ML()
    {
        try
        {
            List<Autodesk.AutoCAD.DatabaseServices.Entity> ents = getMLS();
            if (ents == null)
            {
                return;
            }

            
            // Uses every project route; if PrTrasses is null, the foreach throws and the empty
            // catch ends the command silently.
            Trasses tr = psm_Vars.PrTrasses;

            double min_dr = psm_Vars.psmSettings.DopuskPlanLen;
            int idreplace = 0;
            int idtrassa = 0;
            int idnums = 0;
            List<posML> enlist = new List<posML>();


            // Unlike the chainage command, leaders are never removed from enlist here, so one
            // leader can number several points that lie within tolerance of it.
            foreach (var item in ents)
            {
                posML ret = null;
                if (IsValidDML(ref ret, item as Autodesk.AutoCAD.DatabaseServices.MLeader))
                {
                    enlist.Add(ret);
                }
            }
            foreach (Trassa item in tr)
            {
                if (item == null)
                {
                    continue;
                }
                // Snapshot of the counter, used below to tell whether this route received any
                // number.
                int ids = idreplace;
                foreach (Communic c in item.Trubs)
                {
                    piket ptb = c.AXE.PlanSegment;
                    if (ptb == null)
                    {
                        continue;
                    }

                    // A pipe's start point is numbered through its left-side data, and the last
                    // pipe's end point through the right side.
                    Can_Set_Num(c, ptb, enlist, min_dr,false ,ref idreplace);
                    if (c.GetNextTrb(1) == null)
                    {
                        Can_Set_Num(c, ptb.GetBase(), enlist, min_dr, true, ref idreplace);
                    }
                }
                // Only routes that got at least one number are counted and saved; each adds
                // Trubs.Count + 1 possible points, e.g. 4 pipes give 5 points.
                if(idreplace > ids)
                {
                    idnums += item.Trubs.Count + 1;
                    idtrassa++;
                    item.SaveLocal_Data_Segments(false, false, false);
                }
            }

            if (idreplace > 0)
            {
                MessageBox.Show("Присвоено номеров " + idreplace.ToString() + '\n' + " из " +
                    idnums.ToString() + " возможных" + '\n' +
                    "Обработано " + ents.Count.ToString() + " мультивыносок." + '\n' + "Обработано " + idtrassa.ToString() + " трасс.");
            }
            else
            {
                MessageBox.Show("Номера не были присвоены. \n Возможно пр. трасс нет или они не загружены в ПС Профиль");
            }
        }
        catch
        {

        }
    }
    /// <summary>
    /// Returns the first leader, in list order, whose position is within razval of the point on
    /// both axes, inclusive. With razval 0.5 and a point at (10, 10), a leader at (10.4, 9.6)
    /// matches and one at (10.6, 10) does not. Returns null when none is in range.
    /// </summary>
    public posML GET_MLEADER(piket PlanPnt, List<posML> mls, double razval)
    {
        List<posML> ret = mls.FindAll(x => Math.Abs(x.p.X - PlanPnt.x) <= razval &&
                                               Math.Abs(x.p.Y - PlanPnt.y) <= razval);
        if ((ret != null) && (ret.Count > 0))
        {
            return ret[0];
        }
        return null;
    }
    /// <summary>
    /// Same inclusive square match as GET_MLEADER; the first leader's text becomes the number. With
    /// asRight it goes to dtColRight when the right well is visible, else to the NameHar of AXE's
    /// base. Otherwise it goes to dtColLeft or to AXE.NameHar. k grows by one per match, and the
    /// leader stays in the list.
    /// </summary>
    public void Can_Set_Num(Communic trb, piket PlanPnt, List<posML> pml, double razval, bool asRight, ref int k)
    {
        List<posML> ret = pml.FindAll(x => Math.Abs(x.p.X - PlanPnt.x) <= razval &&
                                               Math.Abs(x.p.Y - PlanPnt.y) <= razval);

        if ((ret != null) && (ret.Count > 0))
        {
            string newnum = ret[0].txt;
            if (asRight)
            {
                if (trb.IsColVis(true))
                {
                    trb.dtColRight.Col_Number = newnum;
                }
                else
                {
                    trb.AXE.GetBase().NameHar = newnum;
                }
            }
            else
            {
                if (trb.IsColVis(false))
                {
                    trb.dtColLeft.Col_Number = newnum;
                }
                else
                {
                    trb.AXE.NameHar = newnum;
                }
            }
            k++;
        }
    }
    /// <summary>
    /// Проставляет номера колодцев трассы по мультивыноскам
    /// </summary>
    /// <param name="atrs"></param>
    public void COL_FND_NUMCOL_TRASSA(Trassa atrs)
    {
        // Any exception not caught by the per-leader try below ends up in the catch that shows
        // error 104 with the exception message.
        try
        {
            List<Autodesk.AutoCAD.DatabaseServices.Entity> ents = getMLS();
            if (ents == null)
            {
                return;
            }

            Trasses tr = new Trasses();

            // A given route is processed alone; a null argument means every project route.
            if (atrs != null)
            {
                tr.Add(atrs);
            }
            else
            {
                tr = psm_Vars.PrTrasses;
            }

            if (tr == null)
            {
                return;
            }

            double min_dr = psm_Vars.psmSettings.DopuskPlanLen;
            int idreplace = 0;
            int idpossible = 0;
            foreach (Trassa item in tr)
            {
                if (item == null)
                {
                    continue;
                }
                // Every non-null route adds its Trubs.Count + 1 points to the possible total,
                // whether or not anything matches.
                idpossible += item.Trubs.Count + 1;
                foreach (Communic c in item.Trubs)
                {
                    if (c.AXE == null)
                    {
                        continue;
                    }
                    piket ptb = c.AXE.PlanSegment;
                    // Both ends are first marked "!" so that any point no leader matches keeps
                    // that mark when the route is saved. The right end is reset for every pipe but
                    // searched below only for the last pipe.
                    if (ptb != null)
                    {
                        //Коллекторы
                        if (c.LColVis)
                        {
                            c.dtColLeft.Col_Number = "!";
                        }
                        else
                        {
                            c.AXE.NameHar = "!";
                        }
                        if (c.RColVis)
                        {
                            c.dtColRight.Col_Number = "!";
                        }
                        else
                        {
                            c.AXE.GetBase().NameHar = "!";
                        }

                        // Scans the raw leader list rather than a filtered posML list, with a
                        // strict < tolerance test unlike the <= in GET_MLEADER; the first match
                        // wins and ends the scan.
                        foreach (var en in ents)
                        {
                            if ((en as Autodesk.AutoCAD.DatabaseServices.MLeader).MText != null)
                            {
                                try
                                {
                                    string txtml = (en as Autodesk.AutoCAD.DatabaseServices.MLeader).MText.Text;


                                    Point3d origin=new Point3d(0,0,0);

                                    // When getPOSML cannot produce a position, the leader is
                                    // ignored for this point.
                                    if(getPOSML(en as Autodesk.AutoCAD.DatabaseServices.MLeader, ref origin)&&
                                      Math.Abs(origin.X - ptb.x) < min_dr &&
                                      Math.Abs(origin.Y - ptb.y) < min_dr)                                    
                                    {
                                        if (c.IsColVis(false))
                                        {
                                            c.dtColLeft.Col_Number = txtml;
                                        }
                                        else
                                        {
                                            c.AXE.NameHar = txtml;
                                        }
                                        idreplace++;
                                        break;
                                    }
                                }
                                catch
                                {
                                    // A leader whose reading throws is set to colour index 1 as a
                                    // flag, and the scan goes on with the next leader.
                                    acad_Func.SetColor_EntById(en.ObjectId, 1);
                                }
                            }
                        }
                        // The route's end point is only searched for the last pipe, and only when
                        // GetBase() is not null.
                        if (c.GetNextTrb(1) == null)
                        {
                            foreach (var en in ents)
                            {
                                if ((en as Autodesk.AutoCAD.DatabaseServices.MLeader).MText != null)
                                {
                                    try
                                    {
                                        string txtml = (en as Autodesk.AutoCAD.DatabaseServices.MLeader).MText.Text;
                                        Point3d origin = new Point3d(0, 0, 0);
                                        if(getPOSML(en as Autodesk.AutoCAD.DatabaseServices.MLeader, ref origin)&&
                                             ptb.GetBase() != null &&
                                           Math.Abs(origin.X - ptb.GetBase().x) < min_dr &&
                                           Math.Abs(origin.Y - ptb.GetBase().y) < min_dr)                                        
                                        {
                                            if (c.IsColVis(true))
                                            {
                                                c.dtColRight.Col_Number = txtml;
                                            }
                                            else
                                            {
                                                c.AXE.GetBase().NameHar = txtml;
                                            }
                                            idreplace++;
                                            break;

                                        }
                                    }
                                    catch
                                    {
                                        acad_Func.SetColor_EntById(en.ObjectId, 1);
                                    }
                                }
                            }
                        }
                    }
                }
                // Every route is saved, matched or not, so the "!" marks on unmatched points are
                // stored too.
                item.SaveLocal_Data_Segments(false, false, false);
            }
            if (idreplace > 0)
            {
                string trs_msg = "";
                // The route name is added only when a single route was passed in.
                if (atrs != null)
                {
                    trs_msg = '\n' + "Обрботана трасса:" + atrs.SolutionName;
                }
                MessageBox.Show("Присвоено номеров " + idreplace.ToString() + " из " + idpossible.ToString() + " возможных." + '\n' +
                    "Обработано " + ents.Count.ToString() + " мультивыносок." + trs_msg);
            }
            else
            {
                MessageBox.Show("Номера не были присвоены. \n Возможно пр. трасс нет или они не загружены в ПС Профиль");
            }
        }
        catch (System.Exception e)
        {
            MessageBox.Show("Ошибка 104: Ошибка команды PSM_COL_GET_NUM" + '\n' + e.Message);
        }
    }
    //PSM_COL_INFO
    [CommandMethod("PSM_COL_INFO")]
    public void COMM_DARW_COL_TABL_INFO()
    {
        // Opens the form without blocking; the command returns at once.
        FrmListData dt = new FrmListData();
        dt.Show();
    }
    //COMM_DARW_COL_TABL
    public void COMM_DARW_COL_TABL(string[] TYPE_NET)
    {

        Trasses prtr = psm_Vars.PrTrasses;
        if (prtr == null)
        {
            return;
        }
        List<string> data = new List<string>();
        foreach (Trassa item in prtr)
        {
            if (item == null)
            {
                continue;
            }
            // Only routes of the requested network types contribute rows.
            if (item.IsNetWorkType(TYPE_NET))
            {
                GET_COL_INFO(item, ref data);
            }
        }
        // Sorts whole rows as strings, and each row starts with X formatted "000.00", so the order
        // follows the text, not the value: "1234.50" sorts before "999.00".
        data.Sort();
        string headertxt = "X" + '\t' +
            "Y" + '\t' +
            "№ колодца" + '\t' +
            "Пикет" + '\t' +
            "отм. н.тр." + '\t' +
            "отм. сущ. зем." + '\t' +
            "гл. от сущ. зем" + '\t' +
            "отм. пл. зем." + '\t' +
            "гл. от пл. зем.";
        // The header is inserted after sorting so it always stays on the first line.
        data.Insert(0, headertxt);
        string outdatatxt = "";
        foreach (string item in data)
        {
            // Rows end in CRLF and columns are tab-separated, so the text pastes into a
            // spreadsheet as a table.
            outdatatxt += item + '\r' + '\n';
        }
        if (outdatatxt == "")
        {
            MessageBox.Show("Нет данных");
            return;
        }
        Clipboard.SetText(outdatatxt);
        MessageBox.Show("Данные по колодцам в буфере обмена.");
    }
    /// <summary>
    /// Adds a left-well row at each pipe's start point when the left well is visible. A right-well
    /// row is added only at the last pipe's end point, when that well is visible and the base point
    /// exists. Empty rows from get_info_col are dropped.
    /// </summary>
    public void GET_COL_INFO(Trassa t, ref List<string> data)
    {
        if (t.Trubs != null)
        {
            foreach (Communic c in t.Trubs)
            {
                piket pl = c.AXE.PlanSegment;
                if (pl != null)
                {
                    if (c.LColVis)
                    {
                        string dt = get_info_col(c.dtColLeft, c, pl, false);
                        if (dt != "")
                        {
                            data.Add(dt);
                        }
                    }
                    if (c.RColVis)
                    {
                        if (c.GetNextTrb(1) == null)
                        {
                            if (pl.GetBase() != null)
                            {
                                string dt = get_info_col(c.dtColRight, c, pl.GetBase(), true);
                                if (dt != "")
                                {
                                    data.Add(dt);
                                }
                            }
                        }
                    }
                }
            }
        }
    }
    [CommandMethod("PSM_SET_LEN")]
    public void COMM_POLY_SET_LEN()
    {
        // Used as the target length when the entered length is zero or negative.
        double lenl = 1.825;
        double l = milevo.acad_Func.get_num("Укажите нужную длину");
        // Node index of the scaling base point; it is truncated to int when passed on.
        double ind = milevo.acad_Func.get_num("Укажите номер узла базовой точки удлинения(для полилинии)");
        if (l > 0)
        {
            lenl = l;
        }
        Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        if (doc == null)
        {
            return;
        }

        foreach (Trassa item in psm_Vars.PrTrasses ?? new Trasses())
        {
            // Only routes made of exactly one pipe are rescaled.
            if (item.Trubs.Count != 1)
            {
                continue;
            }
            Autodesk.AutoCAD.DatabaseServices.Entity ent = null;
            // The route polyline is looked up by the handle stored in AXE.ID.
            milevo.acad_Func.get_obj_ByHandle(item.AXE.ID, doc, ref ent);
            if (ent != null)
            {
                // Ratio of target to current length: a 3.65 polyline with target 1.825 gets scale
                // 0.5.
                double scale = lenl / (ent as Autodesk.AutoCAD.DatabaseServices.Polyline).Length;
                milevo.acad_Func.SetScale_EntById(ent.ObjectId, scale, (int)ind);
            }
        }
    }
    /// <summary>
    /// Writes the smallest H1.H among RZems entries 1 and up into retmin, never raising the
    /// incoming value, so callers start it at double.MaxValue. Returns false, leaving retmin
    /// unchanged, when RZems is null or has fewer than two entries.
    /// </summary>
    public bool getminZemRedCol(DataColdec col, ref double retmin)
    {
        if (col.RZems == null)
        {
            return false;
        }
        if (col.RZems.Count < 2)
        {
            return false;
        }

        // Entry 0 is skipped; get_info_col reports that entry separately as the existing ground
        // level.
        for (int i = 1; i < col.RZems.Count; i++)
        {
            // E.g. entries 1 and 2 at 101.20 and 100.80 leave retmin at 100.80.
            retmin = Math.Min(col.RZems[i].H1.H, retmin);
        }
        return true;
    }
    public string get_info_col(DataColdec col, Communic trb, piket Ln, bool AsRight)
    {
        string rettxt = "";
        // Pipe elevation text; the comma becomes a dot so the invariant-culture parse below
        // accepts it. A right-side well uses the elevation of the axis's base point.
        string z1 = trb.AXE.H1.FH(true, "#.00").Replace(",", ".");
        if (AsRight)
        {
            z1 = trb.AXE.GetBase().H1.FH(true, "#.00").Replace(",", ".");
        }
        // Defaults: "0.0" for existing ground, and "нет данных" for planned ground until a value
        // is found.
        string z2 = "0.0";
        string z3 = "нет данных";
        if (AsRight)
        {
            if (trb.dtColRight != null)
            {
                // CalcZem runs before RZems is read, and entry 0 is read without a count check.
                trb.dtColRight.CalcZem();
                z2 = string.Format("{0:000.00}", trb.dtColRight.RZems[0].H1.H);
                double min1 = double.MaxValue;

                if (getminZemRedCol(trb.dtColRight, ref min1))
                {
                    z3 = string.Format("{0:000.00}", min1);
                }
            }
        }
        else
        {
            if (trb.dtColLeft != null)
            {
                trb.dtColLeft.CalcZem();
                z2 = string.Format("{0:000.00}", trb.dtColLeft.RZems[0].H1.H);
                double min1 = double.MaxValue;

                if (getminZemRedCol(trb.dtColLeft, ref min1))
                {
                    z3 = string.Format("{0:000.00}", min1);
                }
            }
        }
        double zpostsamo = 0;
        double zzamlika = 0;
        if (z3 == "нет данных")
        {
            // A left point uses only the left value and a right point only the right value.
            // Values at or below HErrVAl() don't count.
            if (!AsRight && trb.L_SelectZemValForColodec > obmevel.psm_knl.psm_function_system.HErrVAl())
            {
                z3 = string.Format("{0:000.00}", trb.L_SelectZemValForColodec);
            }
            else if (AsRight)
            {
                if (trb.R_SelectZemValForColodec > obmevel.psm_knl.psm_function_system.HErrVAl())
                {
                    z3 = string.Format("{0:000.00}", trb.R_SelectZemValForColodec);
                }
            }
        }
        double minzem = obmevel.psm_knl.psm_function_system.HErrVAl();
        // z1 is parsed with the invariant culture, z2 with the current culture it was formatted
        // in. If either parse fails, the empty string is returned and the caller drops the row.
        if (double.TryParse(z1, NumberStyles.Float, CultureInfo.InvariantCulture, out zpostsamo) && double.TryParse(z2, out zzamlika))
        {
            string gpl = "нет данных";


            // While z3 is still "нет данных" this parse fails, and the planned-ground depth stays
            // "нет данных".
            if (double.TryParse(z3, out minzem))
            {
                // Depth below planned ground; "#.00" drops a leading zero, so 0.5 prints ".50",
                // while 101.20 - 98.50 prints "2.70".
                gpl = string.Format("{0:#.00}", minzem - zpostsamo);
            }
            else
            {
                minzem = obmevel.psm_knl.psm_function_system.HErrVAl();
            }
            // Column order matches the header built in COMM_DARW_COL_TABL: X, Y, number, picket
            // name, pipe level, existing ground, depth, planned ground, depth.
            rettxt = string.Format("{0:000.00}", Ln.x) + '\t' +
                string.Format("{0:000.00}", Ln.y) + '\t' +
                col.Col_Number + '\t' +
                        Ln.Name + '\t' +
                    z1 + '\t' +
                    z2 + '\t' +
                    string.Format("{0:#.00}", zzamlika - zpostsamo) + '\t' +
                    z3 + '\t' + gpl;
        }
        return rettxt;
    }
    [CommandMethod("PSM_STRETCH_X")]
    public void COMM_MOVE_STRAECH()
    {
        Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
        Database db = doc.Database;
        // The selection is taken before the factor and the insertion point are asked for.
        PromptSelectionResult sel = doc.Editor.GetSelection();
        double scalex = milevo.acad_Func.get_num("Укажите коэффициент растягивания");
        // A factor of exactly 1 would change nothing, so the command ends; any other value, zero
        // included, goes on.
        if (scalex == 1)
        {
            return;
        }
        Point3d pt = new Point3d(0, 0, 0);
        if (!milevo.acad_Func.get_pnt("Укажите точку вставки", ref pt))
        {
            return;
        }
        List<Autodesk.AutoCAD.DatabaseServices.Entity> EntsN = new List<Autodesk.AutoCAD.DatabaseServices.Entity>();

        // A cancelled selection leaves sel.Value null, so its first use throws and the empty catch
        // ends the command without a message, as does any other failure.
        try
        {
            // Extents of the original selection; their lower-left corner sets the shift applied at
            // the end.
            Extents2d ext = milania.psm_ovs.getRange(sel.Value.GetObjectIds(), doc);

            // Only lines, polylines, texts, mtexts, circles, ellipses and block references are
            // cloned; other types are ignored. X is multiplied about X = 0, and Y is unchanged.
            foreach (ObjectId item in sel.Value.GetObjectIds())
            {
                Entity ent = null;
                milevo.acad_Func.get_obj_ByID(item, doc, ref ent);
                if (ent != null)
                {
                    if (ent is Autodesk.AutoCAD.DatabaseServices.Line)
                    {
                        Autodesk.AutoCAD.DatabaseServices.Line l = ent.Clone() as Autodesk.AutoCAD.DatabaseServices.Line;
                        l.StartPoint = new Point3d(l.StartPoint.X * scalex, l.StartPoint.Y, l.StartPoint.Z);
                        l.EndPoint = new Point3d(l.EndPoint.X * scalex, l.EndPoint.Y, l.EndPoint.Z);
                        EntsN.Add(l);
                    }
                    if (ent is Autodesk.AutoCAD.DatabaseServices.Polyline)
                    {
                        Autodesk.AutoCAD.DatabaseServices.Polyline l = ent.Clone() as Autodesk.AutoCAD.DatabaseServices.Polyline;
                        for (int i = 0; i < l.NumberOfVertices; i++)
                        {
                            // Each 2D vertex is stretched on X only.
                            l.SetPointAt(i, new Point2d(l.GetPoint2dAt(i).X * scalex, l.GetPoint2dAt(i).Y));
                        }
                        EntsN.Add(l);
                    }
                    // Texts, circles, ellipses and blocks keep their size; only their insertion or
                    // centre point is stretched, and Z is set to 0.
                    if (ent is Autodesk.AutoCAD.DatabaseServices.DBText)
                    {
                        Autodesk.AutoCAD.DatabaseServices.DBText l = ent.Clone() as Autodesk.AutoCAD.DatabaseServices.DBText;
                        l.Position = new Point3d(l.Position.X * scalex, l.Position.Y, 0);
                        EntsN.Add(l);
                    }
                    if (ent is Autodesk.AutoCAD.DatabaseServices.MText)
                    {
                        Autodesk.AutoCAD.DatabaseServices.MText l = ent.Clone() as Autodesk.AutoCAD.DatabaseServices.MText;
                        l.Location = new Point3d(l.Location.X * scalex, l.Location.Y, 0);
                        EntsN.Add(l);
                    }
                    if (ent is Autodesk.AutoCAD.DatabaseServices.Circle)
                    {
                        Autodesk.AutoCAD.DatabaseServices.Circle l = ent.Clone() as Autodesk.AutoCAD.DatabaseServices.Circle;
                        l.Center = new Point3d(l.Center.X * scalex, l.Center.Y, 0);
                        EntsN.Add(l);
                    }
                    if (ent is Autodesk.AutoCAD.DatabaseServices.Ellipse)
                    {
                        Autodesk.AutoCAD.DatabaseServices.Ellipse l = ent.Clone() as Autodesk.AutoCAD.DatabaseServices.Ellipse;
                        l.Center = new Point3d(l.Center.X * scalex, l.Center.Y, 0);
                        EntsN.Add(l);
                    }
                    if (ent is Autodesk.AutoCAD.DatabaseServices.BlockReference)
                    {
                        Autodesk.AutoCAD.DatabaseServices.BlockReference l = ent.Clone() as Autodesk.AutoCAD.DatabaseServices.BlockReference;
                        l.Position = new Point3d(l.Position.X * scalex, l.Position.Y, 0);
                        EntsN.Add(l);
                    }
                }
            }
            List<ObjectId> idss = new List<ObjectId>();
            // The stretched clones are added to the drawing as new entities, and their ids come
            // back in idss; the originals stay where they were.
            milevo.acad_Func.add_Ents_ids(EntsN, ref idss, false);
            foreach (var item in idss)
            {
                Entity ent = null;
                milevo.acad_Func.get_obj_ByID(item, doc, ref ent);
                if (ent != null)
                {
                    var ext2 = ent.GeometricExtents;
                    // Every clone gets the same offset: the insertion point minus the lower-left
                    // corner of the original selection's extents, its X multiplied by the factor
                    // as the clones were. With pt (100, 50), extents starting at (20, 10) and
                    // factor 2, each clone shifts by (60, 40), so their layout
                    // relative to one another is kept.
                    Point3d ptrans=new Point3d(pt.X - ext.MinPoint.X * scalex, pt.Y - ext.MinPoint.Y,0);
                    milevo.acad_Func.Move(item, ptrans);
                }
            }
        }
        catch
        {

        }
    }
}
