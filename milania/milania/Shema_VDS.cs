/*
 * Sizes every segment of a flow network that drains into the outlet segment max. GetStartPotoks
 * walks upstream from max and collects the head segments, those with no inflow, into variants.
 * RemotePotok picks the head with the longest path down, and SelectPotok copies each head and the
 * segments below it into pots. EXECUTE_SHEMA then numbers levels so upstream segments come first
 * and pushes Bassein_Area downstream level by level. It runs VDS_Q on each segment, which grows
 * the diameter until the computed flow fits, and builds a text report.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using obmevel.psm_knl.psm_Kernel;
using obmevel.psm_knl.psm_Global;
using System.Windows.Forms;

namespace milania
{
    public class Shema_VDS
    {
        public double Ht = 0;
        public static string TRep;
        public int mode = 0;
        public List<Potok> pots;
        public List<Potok> variants;
        public string Name;
        /// <summary>
        /// The outlet segment the upstream walks start from; the local max inside RemotePotok hides
        /// this field.
        /// </summary>
        public Potok max;
        
        public HashSet<Trassa> GetTrasses()
        {
            HashSet<Trassa> tras = new HashSet<Trassa>();
            foreach (var pot in pots)
            {
                // Every segment must carry a Communic; one built by the bare constructor has none
                // and throws here.
                if (pot.Mytrb.MyTrassa != null) tras.Add(pot.Mytrb.MyTrassa);
            }
            return tras;
        }
        
        public Shema_VDS(string n, Potok maxP)
        {
            Name = n;
            max = maxP;
            variants = new List<Potok>();
            pots = new List<Potok>();
        }
        public List<Potok> GetNodes()
        {
            //выбрать сеть на основе идущих потоков
            return pots.FindAll(x => x.IsNode());
        }
        public void SelectPotok()
        {
            foreach (var pot in variants)
            {
                pots.Add(pot);
                // Follows output links to the last segment. A segment already in pots with the
                // same node positions is not added again, so a chain shared by several heads
                // appears once.
                Potok nP = pot.n2.output;
                while (nP != null)
                {
                    Potok p = pots.Find(x => x.isEqual(nP));
                    if (p == null) pots.Add(nP);
                    nP = nP.n2.output;
                }
            }
        }
   
        public void Calc_S(int MAXL)
        {
            List<Potok> change;
            for (int L = 0; L <= MAXL; L++)
            {
                // Levels ascend downstream, so every upstream segment has added its area before
                // its receiver passes the sum on. Heads of 2 and 3 at level 1 feeding a segment of
                // 1 give it 6.
                change = pots.FindAll(x => x.Level == L);
                foreach (var pot in change)
                {
                    pot.OutPotok_plus_S();
                }
            }
        }
        public Potok RemotePotok()
        {
            try
            {
                // variants is rebuilt on each call. The strict > keeps the first of equal lengths,
                // and any failure, such as an unlinked node, returns null.
                GetStartPotoks();
                double maxLen = 0;
                Potok max = null;
                foreach (var pot in variants)
                {
                    double d = pot.maxLen();
                    if (d > maxLen)
                    {
                        maxLen = d;
                        max = pot;
                    }
                }
                return max;
            }
            catch { return null; }
        }
        public void GetStartPotoks()
        {
            variants.Clear();
            // Starting at max's end node makes max itself one of the inputs examined.
            GetFreePotok(max.n2);
        }
        public void GetFreePotok(Node StartNode)
        {
            for (int i = 0; i < StartNode.input.Count; i++)
            {
                Potok p = StartNode.input[i];
                // Recursion climbs through each segment's start node until a segment with no
                // inflow is found, and that segment is recorded as a head.
                if (p.Stop()) variants.Add(p);
                else GetFreePotok(p.n1);
            }
        }
        public bool SetDefTime(double def = 5)
        {
            // Only the head with the longest path gets the default time; other heads keep their
            // tStart, which is 0 unless set.
            Potok p = RemotePotok();
            if (p != null)
            {
                p.tStart = def;
                return true;
            }
            else return false;
        }

        public void EXECUTE_SHEMA(ref string Report)
        {
            // Any exception shows its message and leaves Report as it was.
            try
            {
         
                int MaxL = 0;
                // Order matters: Calc_S and Calc_Q select segments by level, and Calc_Q's flows
                // use the area Calc_S has summed.
                MaxLevel(max, ref MaxL);
                SetMaxLevel(MaxL);
                Set_Level_minus(ref max);
                Calc_S(MaxL);
                // When the setting ForTets equals the text shown, each segment's level is passed
                // to Add_Text at its Center().
                if (psm_Vars.psmSettings.ForTets == "Да")
                {
                    foreach (var pot in pots)
                    {
                        milevo.acad_Func.Add_Text(pot.Center(), pot.Level.ToString());
                    }
                }
                Calc_Q(MaxL);
                Report = test_Report();
            }
            catch (Exception err) { MessageBox.Show(err.Message); }
        }


        public void Calc_Q(int maxL)
        {
            string repThis;
            List<Potok> change;
            repThis = "";
            for (int L = 0; L <= maxL; L++)
            {
                // Same upstream-first order as Calc_S, so every input's tStart is final before
                // _tStart reads it for the segment below.
                change = pots.FindAll(x => x.Level == L);
                if (change != null)
                {
                    foreach (var pot in change)
                    {
                        VDS_Q_POTOK(pot, ref repThis);
                    }
                }
            }
        }


        public string test_Report()
        {
            // Sorted by level, so heads come first; each line gives the level, the summed
            // Bassein_Area and the start point.
            List<Potok> added = pots.OrderBy(Potok => Potok.Level).ToList();
            string report = "";
            foreach(var pot in added) report += "L: " + pot.Level
                    +" S = "+System.Math.Round(pot.Mytrb.Bassein_Area, 4)
                    + " (x=" + Math.Round(pot.start.x, 2) + "y=" + Math.Round(pot.start.y, 2) + ")\n";
            return report;
        }

        // Алгоритм определения индексов составных потоков. 
       

        public void MaxLevel(Potok p, ref int MaxL)
        {
            // MaxL grows by one for every segment in the tree that has inflow, not per depth step,
            // so it is never below the depth. If max is fed by a and b, each fed by one head, the
            // result is 3 while the depth is 2.
            if (p != null && p.n1.input.Count > 0)
            {
                MaxL = MaxL + 1;
                foreach (Potok pi in p.n1.input)
                {
                    MaxLevel(pi, ref MaxL);
                }
            }
        }

        public void SetMaxLevel(int max)
        {
            foreach (Potok p in pots)
            {
                // Every segment in pots starts at MaxL, and Set_Level_minus then lowers the ones
                // upstream of max.
                p.Level = max;
            }
        }
        public void Set_Level_minus(ref Potok p)
        {
            if (p != null)
            {
                for (int i = 0; i < p.n1.input.Count; i++)
                {
                    Potok pi = p.n1.input[i];
                    // Each input is one level below its receiver, and since MaxL is at least the
                    // depth, heads stay at 0 or above. In the example above, max stays at 3, a and
                    // b get 2, and their heads get 1.
                    pi.Level = p.Level - 1;
                    Set_Level_minus(ref pi);
                }
            }
        }

        public double SelectUklon(int d)
        {
            // Gives the value passed to SET_UKLON after a diameter grows: 500 gives -0.002, and
            // any diameter not listed gives +0.001.
            if (d == 315) return -0.003;
            if (d == 400) return -0.0025;
            if (d == 500) return -0.002;
            if (d == 600) return -0.0017;
            if (d == 630) return -0.0017;
            if (d == 800) return -0.0013;
            if (d == 1000) return -0.001;
            if (d == 1200) return -0.001;
            else return 0.001;
        }

        public void VDS_Q_POTOK(Potok pot, ref string tRec)
        {
            double tq = pot._tStart();
            bool plusD = false;
            int nb = 1;

            // VDS_Q returns false only when Select_And_SetNextDia returned non-empty text, with tq
            // rolled back. The loop therefore retries from the same time until the flow fits or
            // that call returns empty text. tq, plusD and nb carry over between calls.
            while (!VDS_Q(ref pot, ref tq, ref plusD, ref nb)) { }

            // The trassa data is saved only when some attempt enlarged the diameter.
            if (plusD)
            {
                if (pot.Mytrb.MyTrassa != null)
                {
                    pot.Mytrb.MyTrassa.SaveLocal_Data_Segments(false, false);
                }
            }
        }
    

    public bool VDS_Q(ref Potok pot,
                         ref double tq,
                         ref bool plusD, ref int Nbas,
                        double P = 1, double N = 1, double n1 = 0.71,
                        double y = 1.54, double q20 = 80, double my = 150/*700-1000*/)
    {
        bool vds_res = true;

        // The absolute value is used, so the negative values SelectUklon sets do not change the
        // speed.
        double iTR = Math.Abs(pot.Mytrb.func_Uklon());
        double d = pot.Mytrb.innerDia;


        //расчет 1
        double L = (pot.Mytrb.AXE.GetBase()).x - (pot.Mytrb.AXE).x; //расстояние между колодцами           
        // cosa is chosen from N: the default N = 1 gives 1, and N = 0.5 fails both tests and keeps
        // 0, so a becomes π/2.
        double cosa = 0;
        if (N > 0.5) cosa = 2 * N - 1;
        if (N < 0.5) cosa = 1 - 2 * N;

        double a = Math.Acos(cosa);

        double aDeg = a * 180 / Math.PI;
        double Sbase = (d / 2000) * Math.Sin(a);
        double L_sector = Math.PI * (d / 2000);
        if (N > 0.5) L_sector = Math.PI * (d / 1000) * (1 - aDeg / 180);
        if (N < 0.5) L_sector = Math.PI * (d / 1000) * (aDeg / 180);

        double Strg = Sbase * (d / 1000) * cosa / 2;
        double Ssec = Math.PI * (Math.Pow((d / 1000), 2) / 8) * (aDeg / 360);
        double w = Math.PI * (Math.Pow((d / 1000), 2) / 8);
        // d is divided by 1000 here (by 2000 for the radius). With N = 1 and d = 500: a = 0, Ssec
        // = Strg = 0, w = π·0.5²/4 ≈ 0.196 and L_sector = π·0.5 ≈ 1.571, so R = 0.125. N = 0.5
        // takes the defaults, half the area and half the length, which gives the same R.
        if (N > 0.5) w = Math.PI * (Math.Pow((d / 1000), 2) / 4) - (Ssec - Strg);
        if (N < 0.5) w = (Ssec - Strg);

        double sherohov = pot.Mytrb.Sherhov;
        double R = w / L_sector;

        double y1 = 2.5 * Math.Sqrt(sherohov) - 0.13 - 0.75 * (Math.Sqrt(R) * (Math.Sqrt(sherohov) - 0.1));
        double C = 1 / (sherohov) * Math.Pow(R, y1);
        double v = C * Math.Sqrt(R * iTR);
        // 100·L/6000 equals L/60, so L = 60 and v = 1 give tp = 1, which is added to tq.
        double tp = (100 * L / 6000) / v;
        tq = tq + tp;
        //расчет 2
        double rt = Math.Log10(P) / Math.Log10(my);
        double A = q20 * Math.Pow(20, n1) * Math.Pow(1 + rt, y);
        // Bassein_Area is rounded to 4 places first. tq already includes this segment's time, and
        // since 1.2·n1 − 0.1 is positive (0.752 by default), a longer tq lowers Qp.
        double Qp = (0.27) * Math.Pow(A, 1.2) * Math.Round(pot.Mytrb.Bassein_Area, 4) / Math.Pow(tq, 1.2 * n1 - 0.1);

        // The flow the section w carries at speed v, scaled by 1000 to the units both flows are
        // labelled in.
        double Qn = w * v * 1000;
        string del;
        if (Qp > Qn)
        {
            // Comparing the size before and after Select_And_SetNextDia shows whether it grew;
            // only a growth sets plusD and applies SelectUklon.
            int oldD = pot.Mytrb.GetProjectDia(false);
            del = pot.Mytrb.Select_And_SetNextDia();
            bool grew = oldD < pot.Mytrb.GetProjectDia(false);
            plusD = plusD || grew;
            if (grew)
            {
                double newU = SelectUklon(pot.Mytrb.GetProjectDia(false));
                pot.Mytrb.SET_UKLON(newU, resetReport: false);
            }
            if (del == "") vds_res = true;
            else vds_res = false;
            // On a retry this segment's time is taken back out, so the next call adds the new tp
            // to the same starting time.
            if (!vds_res) tq = tq - tp;
        }
        // Written on every call, so after the last call it holds the time at the segment's end,
        // which _tStart reads for the segment below.
        pot.tStart = tq;
        //Если все диаметры не подошли то истина
        double PrevTrbArea = 0;
        // The previous Communic's area, or 0 when there is none, is subtracted so the row shows
        // this segment's own share next to the total.
        var ptrb = pot.Mytrb.GetPrevTrb(1);
        if (ptrb != null)
        {
            PrevTrbArea = ptrb.Bassein_Area;
        }
        pot.Report_TB = (pot.Mytrb.GET_COLODEC_OR_POINT_NAME()
                + "-"
                + pot.Mytrb.GET_COLODEC_OR_POINT_NAME(true) + '\t'
                + Nbas.ToString() + '\t'
                + Math.Round(pot.Mytrb.Bassein_Area - PrevTrbArea, 3).ToString() + '\t'
                + Math.Round(pot.Mytrb.Bassein_Area, 3).ToString() + '\t'
                + "0,65" + '\t'
                + Math.Round((pot.Mytrb.AXE.GetBase()).x - (pot.Mytrb.AXE).x, 2) + '\t'
                + "ПП" + '\t'
                + d.ToString() + '\t'
                + Math.Round(iTR, 4).ToString() + '\t'
                + Math.Round(v, 2).ToString() + '\t'
                + Math.Round(tp, 2).ToString() + '\t'
                + Math.Round(tq, 2).ToString() + '\t'
                + Math.Round(sherohov, 2).ToString() + '\t'
                + Math.Round(A, 2).ToString() + '\t'
                + Math.Round(Qp, 2).ToString() + '\t'
                + Math.Round(Qn, 2).ToString() + "\r\n");
            
        // Numbers the successive attempts for one segment; VDS_Q_POTOK starts it at 1.
        Nbas = Nbas + 1;
        string t =
             "i=" + Math.Round(iTR, 4) + '\n' +
             "d=" + d + '\n' +
             "L=" + Math.Round(L, 2) + '\n' +
             "COSA=" + Math.Round(cosa, 4) + '\n' +
             "N=" + N + '\n' +
             "Strg=" + Math.Round(Strg, 2) + '\n' +
             "Ssec=" + Math.Round(Ssec, 2).ToString() + '\n' +
             "w=" + Math.Round(w, 2).ToString() + '\n' +
             "R=" + Math.Round(R, 3).ToString() + '\n' +
             "X=" + Math.Round(L_sector, 4).ToString() + '\n' +
             "y1=" + Math.Round(y1, 4).ToString() + '\n' +
             "C=" + Math.Round(C, 4).ToString() + '\n' +
             "v=" + Math.Round(v, 2).ToString() + '\n' +
             "tp=" + Math.Round(tp, 2).ToString() + '\n' +
             "tq=" + Math.Round(tq, 2).ToString() + '\n' +
             "A=" + Math.Round(A, 4).ToString() + '\n' +
             "Qp=" + Math.Round(Qp, 2).ToString() + '\n' +
             "Qn=" + Math.Round(Qn, 2).ToString() + '\n' +
             "S=" + Math.Round(pot.Mytrb.Bassein_Area, 3) + "га\r\n";

        // Decimal points become commas. mode 2 adds the pipe flow, any mode below 5 adds speed and
        // area, and mode 5 replaces everything with the full trace t.
        string amt = "Q=" + Math.Round(Qp, 2).ToString().Replace(".", ",") + "л/с";
        if (mode == 2) amt += "\n" + "Qтр=" + Math.Round(Qn, 2).ToString().Replace(".", ",") + "л/с";
        if (mode < 5) amt += "\n" + "v=" + Math.Round(v, 2).ToString().Replace(".", ",") + "м/с";
        if (mode < 5) amt += "\n" + "S=" + Math.Round(pot.Mytrb.Bassein_Area, 3).ToString().Replace(".", ",") + "га";
        if (mode == 5) amt = t;
        pot.Report_ML = amt;
        return vds_res;
    }

   
    }
}
