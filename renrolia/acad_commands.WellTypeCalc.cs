/*
 * Classifies each structure returned by get_colodecs against a picked TIN surface and reports the
 * result. COMM_CALC_TYPE reads ground levels either at the well point or at two points of a cover
 * block. It takes the depth down to the tray level from Get_Min_lotok and picks a type code
 * through SelectTypeCol_2 or fixed rules. It then writes a sorted position file, draws a marker
 * circle for each typed well and puts a tab-separated report on the clipboard. It clears and fills
 * the shared us list through Add_UCH and reads the per-network totals back at the end. The other
 * members are small helpers: pipe cloning by diameter, a contour command, a text prompt dialog and
 * profile lookups on an alignment.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.Colors;
using Autodesk.Civil.DatabaseServices;
using Entity = Autodesk.AutoCAD.DatabaseServices.Entity;
using Surface = Autodesk.Civil.DatabaseServices.Surface;
using Label = System.Windows.Forms.Label;

namespace renrolia
{
    public partial class acad_commands
    {
        /// <summary>
        /// WithLabel requires a matching text for each well. typeK1 lets unlabeled wells be typed
        /// and swaps the 20 types for the 15 types. isLook is passed negated to Get_Min_lotok. vds2
        /// selects the cover-based two-point mode.
        /// </summary>
        public void COMM_CALC_TYPE(bool WithLabel, bool typeK1,bool isLook,bool vds2)
        {
            // us holds the per-network tallies from Add_UCH; clearing it keeps counts from an
            // earlier run out of this report.
            us.Clear();
            List<Entity> gj = new List<Entity>();
            BlockReference brr = null;
            // VDS setup: when get_ent reports true and the picked entity is a block reference, it
            // becomes the template brr, which is cloned onto each typed well. Otherwise every
            // entity matching the criteria is gathered into gj, and FindMyCover searches it for
            // each well.
            if (vds2)
            {
                bool ent_Iscancel = false;
                Entity crkEnt = null;
                acad_Func.get_ent("Укажите элемент образа крышки колодца",out ent_Iscancel,out crkEnt);
                if(ent_Iscancel)
                {
                    if(crkEnt is BlockReference) brr = crkEnt as BlockReference;               
                }
                else acad_Func.get_Ents_criteria("_psm_colodec_vds_type_02", ref  gj, false); 
            }

            bool exp_coll_koor = false;
            bool ent_Iscan = false;
            Entity Ent;
            // The run ends silently, with no output, when nothing is picked or the pick is not a
            // surface.
            ObjectId IDSur = acad_Func.get_ent("Укажите поверхность-tin", out ent_Iscan, out Ent);
            if (Ent == null) return;
            if (!(Ent is Surface)) return;
            Surface SurF = (Surface)Ent;

            List<Entity> GSection_ents = new List<Entity>();
            List<Structure> Coldcode_Structurs = get_colodecs();
            List<string> TextLabels = null;
            if (WithLabel ==  true)
            {
               // With labels on, a null text list ends the run before any well is processed.
               TextLabels = get_List_Text("Укажите текст метки",true,true,false);
               if (TextLabels == null) return;
            }
            // Totals for the closing block: kol_02 counts VD_08, kol_20 counts both KL types,
            // kol_15 counts both VG types, and kol_idv counts individual wells.
            int kol_02 = 0;
            int kol_20 = 0;
            int kol_15 = 0;
            int kol_idv = 0;
            //Заголовок для Excel
            string header = sHeader();
            // Adds a row of column numbers 0 to 45, each followed by a tab, under the header so
            // report columns can be matched by index.
            string LIN = "";
            for (int i = 0; i <= 45; i++)
                LIN += i.ToString() + '\t';
            header += LIN + '\n';
            // strs collects a report row for every processed well, while csvStrs collects position
            // lines only for typed wells.
            List<string> strs = new List<string>();
            string missing = "";
            List<string> csvStrs = new List<string>();
            foreach (Structure stru in Coldcode_Structurs)
            {
                BlockReference br = null;
                int osdR = 0;
                // The normalized name, with any "(1)" removed, is used both to find the label and
                // as the name column.
                string StrName = NormTxt(stru.Name, '-');
                StrName = StrName.Replace("(1)","").Trim();
                string curLabel = "";
                bool isMissedLabel = false;
                if (WithLabel == true)
                {
                    // The first text that contains the well name wins, so a name that is a
                    // substring of another, such as "K1" inside "K12", can pick up the longer
                    // name's label.
                    foreach(string sss in TextLabels)
                    {
                        if(sss.IndexOf(StrName)!=-1)
                        {
                            curLabel = sss;                        
                            break;
                        }
                    }
                    // isMissedLabel is true when a label was found, and always true when labels
                    // are off. False sends the well name to the missing list and skips the well.
                    isMissedLabel = curLabel!="";
                }else
                {
                    isMissedLabel = true;
                }

                if (isMissedLabel == false)
                {
                    missing += stru.Name + '\n';
                    continue;
                }

                {
                    int Pipescount = stru.ConnectedPipesCount;
                    List<string> llS = new List<string>();
                    string emptyTabl = " " + '\t' + " " + '\t';
                    int lotkDiam = 0;
                    // lh is the tray level in thousandths, truncated: a level of 123.4567 gives
                    // 123456.
                    double lotH = Get_Min_lotok(stru, ref llS, ref lotkDiam, !isLook);

                    int lh = (int)(lotH * 1000);
                    // llS is padded with empty two-column cells up to four entries, so a one-pipe
                    // well gets three. A well with more than four pipes gets no padding.
                    for (int i = 0; i < 4 - Pipescount; i++)
                        llS.Add(emptyTabl);
                    string llss = "";
                    foreach (string s in llS)
                        llss += s;
                    int hT = 0;
                    int hC = 0;
                    // 9999 goes into the position file as the cover angle whenever no cover block
                    // is found or cloned for the well.
                    double coverRotDeg = 9999;
                    if(brr==null && vds2)
                    {
                        // In the VDS mode without a template, each well needs its own cover block
                        // from gj. A well with none is skipped here and is not added to the missing
                        // list. The sewer mode collects no covers and takes the surface at the well.
                        br = FindMyCover(stru, gj);
                        // The block rotation is turned from radians into degrees for the position
                        // file.
                        if (br != null) coverRotDeg = br.Rotation * 180 / Math.PI;
                        else
                        {
                            continue;
                        }
                    } 
                    Point3d rPosition = new Point3d(0, 0, 0);
                    Point3d rPosition1 = new Point3d(0, 0, 0);
                    if (vds2 && br != null)
                    {
                        // getpointZem12 gives two surface points for the cover. hT is the first
                        // point's level and hC the second's, both in thousandths and truncated.
                        getpointZem12(br, ref rPosition, ref rPosition1, SurF);
                        hT = (int)(rPosition.Z*1000);
                        hC = (int)(rPosition1.Z*1000);
                    }
                    else
                    {
                        // Clearing vds2 here lasts for the rest of the run: later wells, the
                        // calcD_Type default, the second type call and the position file name all
                        // follow the one-point path. With a template brr, br is still null at this
                        // point, so the first well that gets here already takes this branch.
                        vds2 = false;
                        double H = 0;
                        getH_formSurface(out H, SurF, stru.Position.X, stru.Position.Y);
                        rPosition = new Point3d(stru.Position.X, stru.Position.Y, H);
                        // hC stays 0 on this path.
                        hT = (int)(H*1000);
                    }
                    // Hd is the depth from ground to tray in thousandths: ground 125.300 and tray
                    // 123.456 give 125300 − 123456 = 1844. Hd1 is the same figure from the second
                    // point, and it is negative when hC is 0.
                    int Hd = hT - lh;
                    int Hd1 = hC - lh;

                    int minH = 0;
                    int minH1 = 0;
                    int kol_ind = 0;
                    double tr_Diam = 0;
                    string EtTYPE_COD = "";
                    int calcD_Type = 1;
                    if(vds2)  calcD_Type = 2;

                    List<string> txtGorl = new List<string>();
                    List<string> txtGorl1 = new List<string>();
                    if(isMissedLabel)
                    {
                       // A label containing "ДК" selects type 2 even in the one-point mode.
                       if(curLabel.IndexOf("ДК")!=-1) calcD_Type = 2;
                    }

                    // Every well starts as TYPE_INDIV and keeps it unless a rule below replaces
                    // it. Wells with zero pipes or more than two pipes always stay individual.
                    EtTYPE_COD = TYPE_INDIV;
                    int osdRadialSize = 0;
                    // These three fixed values only feed SelectTypeCol_2: min_H goes with the
                    // ground-point call and diamRad with the grate-point call.
                    int min_H =    388;
                    int diamRad = 481;
                    int osdRasialSize = 3030;
                    if (curLabel != "" || typeK1)
                    {
                        if (Pipescount == 1)
                        {
                            // A label containing "Р" makes a one-pipe well VD_08 with no depth
                            // check, and tr_Diam stays 0.
                            if(curLabel.IndexOf("Р")!=-1)
                            {
                               EtTYPE_COD =  TYPE_VD_08;
                            }else
                            {
                                // With one pipe, the angle is taken between the pipe and itself.
                                Pipe pipSingle = acad_Func.get_entByID(stru.get_ConnectedPipe(0)) as Pipe;
                                tr_Diam = CalcAngel(stru, pipSingle, pipSingle);
                                int calcDiamF_pram = 300;
                                // The last argument is 450 when the first ground point is higher
                                // than the second, and 300 otherwise. In the one-point mode
                                // rPosition1.Z is 0, so any ground level above zero gives 450.
                                if((rPosition.Z*1000) > (rPosition1.Z * 1000)) calcDiamF_pram = 450;
                                EtTYPE_COD = SelectTypeCol_2(Hd, min_H, lotkDiam, osdRasialSize, ref txtGorl, ref minH, ref osdRadialSize, ref osdR, calcDiamF_pram);
                                // In the two-point mode the second call, by the grate point, replaces
                                // the type from the first call. A one-point run has no grate point
                                // (hC stays 0) and keeps the type by the depth at the well.
                                if (vds2) EtTYPE_COD = SelectTypeCol_2(Hd1, diamRad, lotkDiam, osdRasialSize, ref txtGorl1, ref minH1, ref osdRadialSize, ref osdR, 100);
                            }

                        }
                    }else
                    {
                        // With no label and typeK1 off, only one-pipe wells get a type, always
                        // KL_20 and with no depth check.
                        if (Pipescount == 1)  EtTYPE_COD = TYPE_KL_20;
                    }                    
                    if (Pipescount == 2)
                    {
                        bool ret1 = false;
                        Pipe pip1 = acad_Func.get_entByID(stru.get_ConnectedPipe(0)) as Pipe;
                        Pipe pip2 = acad_Func.get_entByID(stru.get_ConnectedPipe(1)) as Pipe;
                        string angText = "";
                        // ColsIndivid judges the two pipes; only a false result lets the angle and
                        // the depth choose a type.
                        if(!ColsIndivid(pip1, pip2, stru, ref ret1, ref kol_ind, ref angText))
                        {
                            if (EtTYPE_COD != TYPE_VD_08)
                            {
                                int calcDiamF_pram = 300;
                                if ((rPosition.Z * 1000) > (rPosition1.Z * 1000)) calcDiamF_pram = 450;
                                tr_Diam = CalcAngel(stru, pip1, pip2);
                                EtTYPE_COD = SelectTypeCol_2(Hd, min_H, lotkDiam, osdRasialSize, ref txtGorl, ref minH, ref osdRadialSize, ref osdR, calcDiamF_pram);
                                if (vds2) EtTYPE_COD = SelectTypeCol_2(Hd1, diamRad, lotkDiam, osdRasialSize, ref txtGorl1, ref minH1, ref osdRadialSize, ref osdR,100);
                            }
                        }
                    }
                    if (EtTYPE_COD != TYPE_INDIV)
                    {
                        if (brr != null)
                        {
                            // The template cover is cloned onto the well and turned to the pipe
                            // angle plus 180 degrees. coverRotDeg is overwritten here, so the position file
                            // gets this angle.
                            br = (BlockReference)brr.Clone();
                            br.Position = stru.Position;
                            coverRotDeg = tr_Diam + 180; 
                            double rad = coverRotDeg*Math.PI / 180; 
                            acadnet_Primitive_Rotate_blk(ref br, rad, stru.Position);
                            acad_Func.add_Ent(br);
                        }
                    }                    
                    // The swap to the 15 types runs after the cover clone and before the per-type
                    // constants. KL_15 and VG_15 rows therefore get their own cover values but
                    // still count in kol_20 and kol_15.
                    if (typeK1)
                    {
                        if (EtTYPE_COD == TYPE_KL_20) EtTYPE_COD = TYPE_KL_15;
                        if (EtTYPE_COD == TYPE_VG_20) EtTYPE_COD = TYPE_VG_15;
                    }
                    int hO = 0;
                    int diam = 400;
                    string of_crov = "-";
                    string small_cover = "-";
                    string ost1 = "-";
                    string ost2 = "-";
                    // VD_08 keeps "-" in both columns. For other types, a label containing "green"
                    // moves the mark from the small cover column to ost1, and ost1 later picks
                    // "green" or "asfalt" in the position file.
                    if (EtTYPE_COD != TYPE_VD_08)
                    {
                        if(curLabel=="")
                        {
                            small_cover = "1";
                            ost1 = "-";
                        }else
                        {
                            if(curLabel.IndexOf("green") != -1)
                            {
                                small_cover = "-";
                                ost1 = "1";
                            }else
                            {
                                small_cover = "1";
                                ost1 = "-";
                            }
                        }
                    }

                    string cov_c_esche = "-";
                    string L_krishki = "0";
                    string BigVes = "0";
                    // Constants per type, with comma decimal separators as written. TYPE_INDIV
                    // keeps diam 400, hO 0 and zero weights.
                    if (EtTYPE_COD == TYPE_VD_08)
                    {
                        BigVes = "0";
                        diam = 140;
                        hO = 1650;
                        cov_c_esche = "1000";
                        ost2 = "1";
                        kol_02++;
                    }
                    if (EtTYPE_COD == TYPE_KL_20)
                    {
                        BigVes = "1,04";
                        L_krishki = "1,8";
                        hO = 3260;
                        diam = 810;
                        cov_c_esche = "2200";
                        kol_20++;
                    }
                    if (EtTYPE_COD == TYPE_VG_20)
                    {
                        BigVes = "0,92";
                        L_krishki = "1,8";
                        diam = 360;
                        hO = 2130;
                        cov_c_esche = "2200";
                        kol_15++;
                    }
                    if (EtTYPE_COD == TYPE_KL_15)
                    {
                        BigVes = "1,04";
                        L_krishki = "1,8";
                        hO = 3260;
                        diam = 810;
                        cov_c_esche = "1600";
                        kol_20++;
                    }
                    if (EtTYPE_COD == TYPE_VG_15)
                    {
                        BigVes = "0,92";
                        L_krishki = "1,8";
                        diam = 360;
                        hO = 2130;
                        cov_c_esche = "1600";
                        kol_15++;
                    }
                    if(EtTYPE_COD == TYPE_INDIV)
                    {
                        kol_idv++;
                    }

                    // Hздание is the depth plus diam. For KL_20 and VG_20, minH becomes Hздание −
                    // hO: Hd 2500 with KL_20 gives 3310 − 3260 = 50. The clamp to 0 applies to
                    // every type, including a minH returned by SelectTypeCol_2.
                    int Hздание = Hd + diam;
                    if (EtTYPE_COD == TYPE_KL_20) minH =Hздание -  hO;
                    if (EtTYPE_COD == TYPE_VG_20) minH = Hздание - hO;
                    if (minH < 0) minH = 0;
                    // For KL_20 the figure is then recalculated with lotkDiam taken off: 2500 −
                    // 300 + 810 = 3010. minH above already used the earlier value.
                    if (EtTYPE_COD == TYPE_KL_20)
                    {
                        int Hксц = Hd - lotkDiam;
                        Hздание = Hксц + diam;
                    }
                    string gorl = "";
                    string gorlReft = "";
                    // An empty list makes the index throw, which leaves the text empty. This
                    // happens when SelectTypeCol_2 added nothing or was never called for the well.
                    try
                    {
                        gorl = txtGorl[0];
                    } catch { }
                    try
                    {
                        gorlReft = txtGorl1[0];
                    }catch { }
                    // Type 2 marks both the covering column and the small cover column whatever
                    // the label said. Below, it also sets stroz and stroj both to "1" and marks
                    // of_rasf instead of of_ses.
                    if(calcD_Type==2)
                    {
                        of_crov = "1";
                        small_cover = "1";
                    }
                    string stroz = "-";
                    string  stroj = "-";
                    if (EtTYPE_COD == TYPE_VD_08) stroz = "1";else stroj = "1";
                    if(calcD_Type==2)
                    {
                        stroz = "1";
                        stroj = "1";
                    }

                   // h1 is Hd less 350, shown in units with two decimals: Hd 2500 gives 2.15, with
                   // the separator taken from the current culture.
                   double H1 = Hd - 350;
                    string h1 = string.Format("{0:#0.00}",H1/1000);
                    string f1 = "-";
                    string f2 = "-";
                    if (EtTYPE_COD == TYPE_KL_20) f1 = "1";
                    if (EtTYPE_COD ==  TYPE_VG_20) f2 = "1";

                    string of_ses = "-";
                    string of_rasf = "-";
                    if (calcD_Type == 2) of_rasf = "1";else of_ses = "1";
                    // '+' in the neck text becomes ',' before STD_GORLOVINA. For type 2 the two
                    // neck results are merged; if a merge throws, GLV_UNION stays empty or LFD
                    // keeps the first-point result.
                    string LFD = STD_GORLOVINA(gorl.Replace("+", ","));
                    string LFD1 = STD_GORLOVINA(gorlReft.Replace("+", ","));
                    string GLV_UNION = "";
                    if(calcD_Type==2)
                    {
                        try
                        {
                            GLV_UNION = GorlUnion_Str(LFD, LFD1);
                        }catch { }
                        try
                        {
                            LFD = GorlUnion(LFD, LFD1);
                        }catch { }
                    }
                    // Only typed wells go to the position file. inLot_h shifts the tray level: KL
                    // types by −0.540 plus lotkDiam in units (100.000 with 300 gives 99.760,
                    // written as 99760), and VG_15 by −0.400. Because osdRadialSize is zeroed, its
                    // subtraction in the row changes nothing.
                    if (EtTYPE_COD != TYPE_INDIV)
                    {
                        string komp = "ПК-20";
                        double inLot_h = lotH;
                        double calc_lh = 0.540;
                        if (EtTYPE_COD ==  TYPE_KL_20) inLot_h = lotH - calc_lh + lotkDiam / 1000.0;
                        if (EtTYPE_COD == TYPE_KL_15) inLot_h = lotH - calc_lh + lotkDiam / 1000.0;
                        if (EtTYPE_COD == TYPE_KL_15) komp = "ПК-15";
                        if (EtTYPE_COD == TYPE_VG_15) komp = "ПК-15";
                        if (EtTYPE_COD == TYPE_VG_15) inLot_h = lotH - 0.400 ;
                        osdRadialSize = 0;
                        // Column order: network, name, type, komp, neck union (no tab follows it),
                        // h1, Y and X in thousandths, tray, angle, shifted tray, osdR, ground,
                        // cover angle, green or asfalt, second ground level. The 00000 pattern
                        // rounds to whole thousandths. h1 is already a string, so its 00.0 pattern
                        // has no effect and only the dot is turned into a comma.
                        csvStrs.Add(
                                stru.NetworkName + '\t' +
                                StrName + '\t' +
                                EtTYPE_COD + '\t' +
                                komp + '\t' +
                                GLV_UNION +
                                string.Format("{0:00.0}", h1).Replace(".", ",") + '\t' +
                                string.Format("{0:00000}", (stru.Position.Y * 1000)) + '\t' +
                                string.Format("{0:00000}", (stru.Position.X * 1000)) + '\t' +
                                string.Format("{0:00000}", (lotH * 1000)) + '\t' +
                                string.Format("{0:00.0}", tr_Diam).Replace(".", ",") + '\t' +
                                string.Format("{0:00000}", inLot_h * 1000 - osdRadialSize) + '\t' +
                                string.Format("{0:00000}", osdR) + '\t' +
                                string.Format("{0:00000}", rPosition.Z * 1000) + '\t' +
                                string.Format("{0:00.0}", coverRotDeg).Replace(".", ",") + '\t' +
                                (ost1=="1"?"green":"asfalt")+ '\t' +
                                string.Format("{0:00000}", rPosition1.Z * 1000)
                             );
                    }
                    // The report row: "||" follows the name columns, and LFD is joined to of_crov
                    // with no tab between them.
                    string IO = (     stru.NetworkName + '\t' +
                                 StrName + '\t' +
                                 "||" + '\t' +
                                EtTYPE_COD + '\t' +
                                Hздание + '\t' +
                                cov_c_esche + '\t' +
                                Hd + '\t' +
                                hO + '\t' +
                                minH + '\t' +
                                L_krishki + '\t' +
                                BigVes + '\t' +
                                f1 + '\t' +
                                f2 + '\t' +
                                of_ses + '\t' +
                                of_rasf + '\t' +
                                LFD +
                                    of_crov + '\t' +
                                    small_cover + '\t' +
                                    ost1 + '\t' +
                                    ost2 + '\t' +
                                    stroz + '\t' +
                                    stroj + '\t' +
                                    h1
                                );
                    string LN = IO;
                    // exp_coll_koor keeps its false value, so every row gets the pipe cells,
                    // counts and coordinates appended.
                    if (exp_coll_koor == false)
                    {
                        LN = (    
                                     IO + '\t' +
                                     llss +
                                     kol_ind + '\t' +
                                     Pipescount + '\t' +
                                     string.Format("{0:000.00}", (lotH)) + '\t' +
                                     string.Format("{0:000.00}", (rPosition.Z)) + '\t' +
                                     string.Format("{0:000.#}", (stru.Position.X)) + '\t' +
                                     string.Format("{0:000.#}", (stru.Position.Y)) + '\t' +
                                     string.Format("{0:00000}", (stru.Position.Y * 1000)) + '\t' +
                                     string.Format("{0:00000}", (stru.Position.X * 1000)) + '\t' +
                                     string.Format("{0:00.0}", (tr_Diam)) + '\t' +
                                     string.Format("{0:00000}", osdR)
                           );
                    }
                    // Rows are sorted later as plain strings, so they group by network name first.
                    strs.Add(LN);

                    // Add_UCH tallies the type under the network, and the summary block below
                    // reads these tallies back from us.
                    Add_UCH(stru.NetworkName, EtTYPE_COD);

                    // A circle at z 0 marks each typed well, with radius 0.5 for VD_08 and 1
                    // otherwise. It goes on one layer for each network and type pair. Individual
                    // wells get no circle.
                    double csvR = 1;
                    if(EtTYPE_COD == TYPE_VD_08 ) csvR = 0.5;
                    if (EtTYPE_COD != TYPE_INDIV)
                    {
                        Circle ps = new Circle();
                        ps.Radius = csvR;
                        ps.Center = new Point3d(stru.Position.X, stru.Position.Y, 0);
                        ps.Layer = acadnet_Add_laeyer(stru.NetworkName + '_' + EtTYPE_COD);
                        ps.ColorIndex = 40;
                        acad_Func.add_Ent(ps);                   
                    }
                }
            }





             // The file name follows vds2 as it stands after the loop, so a run where vds2 was
             // cleared writes the _01 file. Lines are sorted, each ends with "\n", and they are
             // saved in code page 1251, replacing any existing file.
             string posFile = psm_folders.REVIT + "\\positions_test_01.txt";
            if (vds2) posFile = psm_folders.REVIT + "\\positions_test_02.txt";

            System.Text.StringBuilder csv = new System.Text.StringBuilder();
            csvStrs.Sort();
            csvStrs.ForEach(z =>
           {
               csv.Append(z + "\n");
           });
            System.IO.File.WriteAllText(posFile, csv.ToString(), System.Text.Encoding.GetEncoding(1251));



            // Final report order: header, sorted rows, a blank line, per-network totals, overall
            // totals, then the names of wells with no matching label, one per line, or a note that
            // there are none.
            strs.Sort();
            foreach (string s in strs)
            {
                header += s + '\n';
            }
            header += '\n';


            // Each network entry contributes its name line and four counter lines.
            foreach (UCH_SUMM u in us)
            {
                header += u.Name + '\t' + '\n';
                header += TYPE_INDIV + '\t' + u.indv.ToString() + '\n';
                header += TYPE_KL_20 + '\t' + u.kl20.ToString() + '\n';
                header += TYPE_VG_20 + '\t' + u.vg20.ToString() + '\n';
                header += TYPE_VD_08 + '\t' + u.vd08.ToString() + '\n';
            }

            header += '\n';
            header += "_______________________________________" + '\n';
            header += "индивид.\t" + kol_idv.ToString()  + '\n';
            header += "ВД-8\t" + kol_02.ToString()  + '\n';
            header += "ВГ-20\t" + kol_15.ToString()+ '\n';
            header += "КЛ-20\t" + kol_20.ToString() + '\n';
            header += "Колодцы не были обработаны программой: " + '\t' + (missing == "" ? " таковых нет" : missing);

            // The message appears before the clipboard is filled, and the report text replaces
            // whatever the clipboard held.
            System.Windows.Forms.MessageBox.Show("Расечет завершен. Результат в буфере обмена Вашего компьтера.");
           System.Windows.Forms.Clipboard.SetText(header);
        }
      
        /// <summary>
        /// SelectT maps a nominal diameter to an index in tt and returns a clone of that pipe. 1220
        /// shares index 7 with 1200, and 1020 shares index 6 with 1000. Any other diameter, or an
        /// array too short or with a null slot so the lookup throws, gives null.
        /// </summary>
        Pipe SelectT(int d,Pipe[] tt)
        {
            try
            {
                if (d==80) return (Pipe)tt[0].Clone();
                if (d == 400) return (Pipe)tt[1].Clone();
                if (d == 500) return (Pipe)tt[2].Clone();
                if (d == 630) return (Pipe)tt[3].Clone();
                if (d == 738) return (Pipe)tt[4].Clone();
                if (d == 800) return (Pipe)tt[5].Clone();
                if (d == 1000) return (Pipe)tt[6].Clone();
                if (d == 1200) return (Pipe)tt[7].Clone();
                if (d == 1400) return (Pipe)tt[8].Clone();
                if (d == 1220) return (Pipe)tt[7].Clone();
                if (d == 1020) return (Pipe)tt[6].Clone();
            }catch { }
            return null;
        }
        /// <summary>
        /// ClonePipe fills res only while it is null, so the first successful clone is kept across
        /// repeated calls. A null source or a failed clone leaves res as it was.
        /// </summary>
        public void ClonePipe(Pipe t,ref Pipe res)
        {
            if (res != null) return;
            try
            {
                if (t != null)
                {
                    Pipe nw = (Pipe)t.Clone();
                    if (nw != null)
                    {
                        res = nw;
                        return;
                    }
                }
            }
            catch { }
        }
        /// <summary>
        /// Command that extracts contours from a picked TIN surface at 0.1-unit steps through
        /// ExtractContours. A cancelled pick or a non-surface pick ends it.
        /// </summary>
        [CommandMethod("PSM_CIVIL_HORIZONTALI")]
        public static void PSM_COMM_CIVIL_HORIZONTALI()
        {
            bool ent_Cancel = false;
            Entity Ent;
            ObjectId IDSur = acad_Func.get_ent("Укажите поверхность-tin", out ent_Cancel, out Ent);
            if (Ent == null) return;
            if (!(Ent is Surface)) return;
            TinSurface SurF = (TinSurface)Ent;
            ObjectIdCollection curves = new ObjectIdCollection();

            double incrementalInterval = 0.1;
            curves = SurF.ExtractContours(incrementalInterval);
        }

        /// <summary>
        /// Builds a modal prompt dialog. value goes in as the initial text and comes back as the
        /// box text whichever button closed the form, so callers must check for DialogResult.OK.
        /// Enter and Esc map to the two buttons through AcceptButton and CancelButton.
        /// </summary>
        public static DialogResult InputBox(string title, string promptText, ref string value)
        {
            Form form = new Form();
            Label label = new Label();
            TextBox textBox = new TextBox();
            Button buttonOk = new Button();
            Button buttonCancel = new Button();

            form.Text = title;
            label.Text = promptText;
            textBox.Text = value;

            buttonOk.Text = "OK";
            buttonCancel.Text = "Отмена";
            buttonOk.DialogResult = DialogResult.OK;
            buttonCancel.DialogResult = DialogResult.Cancel;

            label.SetBounds(9, 18, 372, 13);
            textBox.SetBounds(12, 36, 372, 20);
            buttonOk.SetBounds(228, 72, 75, 23);
            buttonCancel.SetBounds(309, 72, 75, 23);

            label.AutoSize = true;
            textBox.Anchor = textBox.Anchor | AnchorStyles.Right;
            buttonOk.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            buttonCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;

            form.ClientSize = new System.Drawing.Size(396, 107);
            form.Controls.AddRange(new Control[] { label, textBox, buttonOk, buttonCancel });
            // The width is recomputed after the controls are added so the auto-sized label fits,
            // and it is never below 300.
            form.ClientSize = new System.Drawing.Size(Math.Max(300, label.Right + 10), form.ClientSize.Height);
            form.FormBorderStyle = FormBorderStyle.FixedDialog;
            form.StartPosition = FormStartPosition.CenterScreen;
            form.MinimizeBox = false;
            form.MaximizeBox = false;
            form.AcceptButton = buttonOk;
            form.CancelButton = buttonCancel;
            DialogResult dialogResult = form.ShowDialog();
            value = textBox.Text;
            return dialogResult;
        }

        /// <summary>
        /// Returns the first profile view id of the alignment, or the default ObjectId, which is
        /// ObjectId.Null, when there is none.
        /// </summary>
        public static ObjectId GetViewID(Alignment trs)
        {
            foreach (ObjectId intel in trs.GetProfileViewIds())
            {
                return intel;
            }
            return default(ObjectId);
        }

        /// <summary>
        /// Returns the first profile of the alignment whose name contains fragment_Name,
        /// case-sensitively. Each profile is opened for read in the caller's transaction tr, which
        /// must be active. With no match it returns false and leaves retID and ProfObj unchanged.
        /// </summary>
        public static bool getProfil_fragment_Name(string fragment_Name, Alignment trs, Transaction tr, ref ObjectId retID, ref Profile ProfObj)
        {
            foreach (ObjectId prID in trs.GetProfileIds())
            {
                Profile prObj = (Profile)tr.GetObject(prID, OpenMode.ForRead);
                if (prObj != null)
                    if (prObj.Name.IndexOf(fragment_Name) != -1)
                    {
                        ProfObj = prObj;
                        retID = prID;
                        return true;
                    }
            }
            return false;
        }
    }
}
