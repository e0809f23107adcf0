/*
 * Builds a polyline "green line" along a pipeline profile that bends around crossing
 * communications. GreenHole starts from one straight segment from the first pipe's start elevation
 * to the last pipe's end elevation. Make then keeps splitting segments wherever a crossing not yet
 * handled lies within dh of the segment's elevation, moving the break point dh+0.3 above or below
 * the crossing. The segments live in the static Lns list, which GreenHole clears on each run. They
 * are then turned into two-point pikets in trs.GreenLines.
 */
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;
using System;
using System.Collections.Generic;
using System.Linq;
namespace milania
{
    public static class anc_analizer
    {
        /// <summary>
        /// Working and result list of segments, shared by all methods here; GreenHole clears it at
        /// the start of each run, so it holds only the latest result.
        /// </summary>
        public static List<anc_Line> Lns;
        public static void GreenHole(Trassa trs, double dh)
        {
            Communic start = trs.Trubs[0];
            Communic end = trs.Trubs[trs.Trubs.Count - 1];
            // Project diameters are divided by 1000 (500 becomes 0.5) and kept in the z of the
            // start and end points.
            double dstart = start.GetProjectDia(false) / 1000;
            double dend = end.GetProjectDia(false) / 1000;
            double l = trs.Get_Len_Full();
            // Points are (profile x, elevation, diameter): the start at x 0 on the first pipe's
            // start elevation, the end at the full route length on the last pipe's base elevation.
            psm_Kernel.Point3d pstart = new psm_Kernel.Point3d(0, start.AXE.H1.H, dstart);
            psm_Kernel.Point3d pend = new psm_Kernel.Point3d(l, end.AXE.GetBase().H1.H, dend);
            if (anc_analizer.Lns == null)
                anc_analizer.Lns = new List<anc_Line>();
            else
                anc_analizer.Lns.Clear();
            anc_analizer.Lns.Add(new anc_Line(pstart, pend, 0));
            int Old = anc_analizer.Lns.Count;
            // Every crossing is reset so it can cause a split again; FindPeres skips crossings
            // already flagged.
            if (trs.Pereses != null)
                foreach (Communic c in trs.Pereses)
                    c.IsGreenOK = false;
            Make(trs, dh, ref Old);
            if (trs.GreenLines == null)
                trs.GreenLines = new List<piket>();
            else
                trs.GreenLines.Clear();
            double L = trs.ms.x;
            string dev = "";
            foreach (anc_Line ln in anc_analizer.Lns) dev += ln.X1() + "    " + ln.X2() + '\n';

            foreach (anc_Line ln in anc_analizer.Lns)
            {
                double x1 = ln.X1();
                double x2 = ln.X2();
                string dev1 = "X1= " + x1 + " X2= " + x2 + '\n';
                string devtrbX1 = "";
                string devtrbX2 = "";
                string deventrx = "";
                double z1 = 0, z2 = 0;
                // The first pipe whose span from AXE.x to its base x contains x1 gives the
                // diameter. z1 is that diameter times the segment's vector, which is +1, -1 or 0
                // for the initial unsplit segment. If no pipe spans x1, z1 stays 0.
                foreach (Communic trb in trs.Trubs)
                {
                    if (x1 >= trb.AXE.x && x1 <= trb.AXE.GetBase().x)
                    {
                        double zd1 = trb.GetProjectDia(false) / 1000;
                        devtrbX1 = "trbX1 = " + trb.AXE.x + '\n' + "trbX2 = " + trb.AXE.x + '\n';
                        z1 = ln.vector * zd1;
                        break;
                    }
                }
                foreach (Communic trb in trs.Trubs)
                {
                    if (x2 >= trb.AXE.x && x2 <= trb.AXE.GetBase().x)
                    {
                        double zd2 = trb.GetProjectDia(false) / 1000;
                        devtrbX2 = "trbX3 = " + trb.AXE.x + '\n' + "trbX4 = " + trb.AXE.x + '\n';
                        z2 = ln.vector * zd2;
                        break;
                    }
                }
                deventrx = "z1= " + z1 + " z2 = " + z2;
                dev += dev1 +devtrbX1+devtrbX2+ deventrx + '\n';
                // Each green line is stored as a piket at the segment start with its end piket
                // appended through Add, with z1 and z2 as elevation values.
                piket p = new piket(ln.X1(), ln.Y1(), new descrH(z1, "не определен"),
                         null, null, null);
                p.Add(new piket(ln.X2(), ln.Y2(), new descrH(z2, "не определен")));
                trs.GreenLines.Add(p);
            }
            
        }
        /// <summary>
        /// Splits the first segment for which FindPeres finds a crossing. The split gives a segment
        /// from the old start to the break point, keeping the old vector, and one from the break
        /// point to the old end, taking the new vector. It recurses while the list grew. Every
        /// split flags one crossing, so at most one split per crossing is possible and the
        /// recursion ends.
        /// </summary>
        public static void Make(Trassa trs, double dh, ref int OldCount)
        {
            OldCount = anc_analizer.Lns.Count;
            foreach (anc_Line trb in anc_analizer.Lns)
            {
                double retx = 0, Yok = 0;
                int vector=0;
                if (FindPeres(trb, trs, dh, ref retx, ref Yok, ref vector))
                {
                    psm_Kernel.Point3d pstart = trb.pnt1;
                    psm_Kernel.Point3d pend = trb.pnt2;
                    int vr = trb.vector;
                    anc_analizer.Lns.Remove(trb);
                    psm_Kernel.Point3d pok = new psm_Kernel.Point3d(retx, Yok, 0);
                    anc_analizer.Lns.Add(new anc_Line(pstart, pok, vr));
                    
                    anc_analizer.Lns.Add(new anc_Line(pok, pend, vector));
                    // The list was changed inside foreach, so the loop must stop here before the
                    // enumerator moves on; the recursive call then starts a fresh pass.
                    break;
                }
            }
            if (anc_analizer.Lns.Count > OldCount) Make(trs, dh, ref OldCount);
        }
        /// <summary>
        /// Scans crossings not yet flagged. Each one's profile x is divided by trs.ms.x and the
        /// segment elevation Y is interpolated there. It accepts the first crossing whose elevation
        /// y is within dh of Y, flags it, and returns the break point. For example, Y 10.2, y 10.0
        /// and dh 0.5 give vector 1 and Yok = 10.0 + 0.5 + 0.3 = 10.8.
        /// </summary>
        public static bool FindPeres(anc_Line trb, Trassa trs, double dh, ref double retx, ref double Yok, ref int vector)
        {
            if (trs.Pereses == null) return false;
            double L = trs.ms.x;
            for (int i = 0; i < trs.Pereses.Count; i++)
            {
                Communic c = trs.Pereses[i];
                if (c.IsGreenOK) continue;
                double x = c.ProfPos.x / L;
                double Y =0;
                if (getOtm(x, trb, ref Y))
                {
                    double y = c.ProfPos.H1.H;
                    double m = Math.Abs(Y - y);
                    if (m <= dh)
                    {
                        trs.Pereses[i].IsGreenOK = true;
                        double step = 0.3;
                        vector=Y > y ? 1 : -1;
                        if (Y>y)
                            Yok = y + dh + step;
                        else
                            Yok = y - dh - step;
                        retx = x;
                        return true;
                    }
                }

            }
            return false;
        }
        /// <summary>
        /// Linear interpolation along the segment, returning false when x is outside X1..X2; this
        /// needs X1 &lt;= X2. For example, (0, 10) to (10, 12) at x 4 gives 10 + 2*4/10 = 10.8. A
        /// zero-length segment hit at its x gives 0/0, so Y becomes NaN.
        /// </summary>
        public static bool getOtm(double x, anc_Line Ln, ref double Y)
        {
            if (x >= Ln.X1() && x <= Ln.X2())
            {
                double xx1 = Math.Abs(Ln.X2() - Ln.X1());
                double xx2 = Ln.X1();
                if (Ln.Y2() < Ln.Y1()) xx2 = Ln.X2();
                Y = Math.Min(Ln.Y1(), Ln.Y2()) + Math.Abs(Ln.Y1() - Ln.Y2()) * (Math.Abs(x - xx2)) / xx1;
                return true;
            }
            return false;
        }
    }
}
