/*
 * Distributes profile rectangles over standard drawing sheets and reports the result. Exceute
 * picks a sheet family by the tallest profile, then CreateList tries to fit every profile on the
 * narrowest sheet of that family that is wide enough. If none is wide enough, FullList fills
 * sheets of the given large size one after another, and the remainder goes through Add_local_list
 * again. Each layout is a Companovka appended to the static list comp, which Exceute resets and
 * result turns into text, so result shows the last run.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;


using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Colors;
using obmevel.psm_knl;
using milevo;

namespace milania
{
    public static class StdList
    {
        /// <summary>
        /// ZapasH and ZapasW are the margins for the frame and title block that Make leaves.
        /// </summary>
        public const int ZapasH = 75;
        public const int ZapasW = 40;
        /// <summary>
        /// Sheet sizes are in millimetres. In each suffixed variant the width grows with the suffix
        /// while the base sheet's height stays, so A4_3 is 630 wide and 297 high.
        /// </summary>
        public static Rectangle A4 = new Rectangle(0, 0, 210, 297);
        public static Rectangle A4_3 = new Rectangle(0, 0, 630, 297);
        public static Rectangle A4_4 = new Rectangle(0, 0, 841, 297);
        public static Rectangle A4_5 = new Rectangle(0, 0, 1051, 297);
        public static Rectangle A4_6 = new Rectangle(0, 0, 1261, 297);
        public static Rectangle A4_7 = new Rectangle(0, 0, 1471, 297);
        public static Rectangle A4_8 = new Rectangle(0, 0, 1682, 297);
        public static Rectangle A4_9 = new Rectangle(0, 0, 1892, 297);
        public static Rectangle A3 = new Rectangle(0, 0, 297, 420);
        public static Rectangle A3_3 = new Rectangle(0, 0, 891, 420);
        public static Rectangle A3_4 = new Rectangle(0, 0, 1189, 420);
        public static Rectangle A3_5 = new Rectangle(0, 0, 1486, 420);
        public static Rectangle A3_6 = new Rectangle(0, 0, 1783, 420);
        public static Rectangle A3_7 = new Rectangle(0, 0, 2080, 420);
        public static Rectangle A2 = new Rectangle(0, 0, 841, 594);
        public static Rectangle A2_3 = new Rectangle(0, 0, 1261, 594);
        public static Rectangle A2_4 = new Rectangle(0, 0, 1682, 594);
        public static Rectangle A2_5 = new Rectangle(0, 0, 2102, 594);
        public static Rectangle A1 = new Rectangle(0, 0, 1189, 841);
        public static Rectangle A1_3 = new Rectangle(0, 0, 1783, 841);
        public static Rectangle A1_4 = new Rectangle(0, 0, 2378, 841);
        public static Rectangle A0 = new Rectangle(0, 0, 841, 1189);
        public static Rectangle A0_2 = new Rectangle(0, 0, 1682, 1189);
        public static Rectangle A0_3 = new Rectangle(0, 0, 2325, 1189);
        /// <summary>
        /// Each family is ordered by increasing width, and Add_local_list takes the first sheet
        /// that fits, so the narrowest suitable sheet wins.
        /// </summary>
        public static Rectangle[] LA4 = new Rectangle[] { A4, A4_3, A4_4, A4_5, A4_6, A4_7, A4_8, A4_9 };
        public static Rectangle[] LA3 = new Rectangle[] { A3, A3_3, A3_4, A3_5, A3_6, A3_7 };
        public static Rectangle[] LA2 = new Rectangle[] { A2, A2_3, A2_4, A2_5 };
        public static Rectangle[] LA1 = new Rectangle[] { A1, A1_3, A1_4 };
        public static Rectangle[] LA0 = new Rectangle[] { A0, A0_2, A0_3 };
    }

    public class GrProfil
    {
        public RectangleF[] profiles;
        /// <summary>
        /// Sums the widths and takes the largest height over the half-open range [st, end). Widths
        /// 100 and 150 with heights 80 and 120 give 250 x 120; an empty range gives width 0 and
        /// height float.MinValue.
        /// </summary>
        public SizeF Gabarit(int st, int end)
        {
            SizeF size = new SizeF(0, float.MinValue);
            for (int i = st; i < end; i++)
            {
                size.Width += profiles[i].Width;
                size.Height = Math.Max(size.Height, profiles[i].Height);
            }
            return size;
        }
    }

    public class Companovka
    {
        public Rectangle list;
        public List<RectangleF> prof;
        public Companovka(Rectangle std)
        {
            this.list = std;
            prof = new List<RectangleF>();
        }
        public override string ToString()
        {
            return "Лист: " + list.Height + "x" + list.Width + " Профилей: " + prof.Count;
        }
        public void addPr(RectangleF pr)
        {
            this.prof.Add(pr);
        }
    }
    public static class Make
    {

        public static List<Companovka> comp;
        /// <summary>
        /// Any exception, such as comp still being null before the first Exceute, gives the fixed
        /// error text instead of a report.
        /// </summary>
        public static string result()
        {
            try
            {
                string report = "";
                float w = 0;
                foreach (var c in comp)
                {
                    report += c.ToString();
                    w = 0;
                    foreach (var p in c.prof)
                    {
                        report += p.Width + "  ";
                        w += p.Width;
                    }
                    report += " = " + w + "\r\n";

                }
                return report;
            }
            catch
            {
                return "ошибка";
            }
        }
        /// <summary>
        /// Fills one sheet from Start, and heights are not checked. The first profile whose running
        /// width total exceeds the usable width (sheet width minus ZapasW) opens the next sheet,
        /// and profiles [Start, i) go on this one. With usable width 1642 (A4_8) and widths 800,
        /// 700, 300, the total passes 1642 at the third, so this sheet takes two and Start becomes
        /// 2. It returns false with Start unchanged once the rest fits, leaving that rest to the
        /// caller.
        /// </summary>
        public static bool FullList(ref int Start, GrProfil gr, Rectangle stdL, ref List<Companovka> res)
        {
            float SumW = 0;
            for (int i = Start; i < gr.profiles.Length; i++)
            {
                SumW += gr.profiles[i].Width;
                // A single profile wider than the sheet is put on a sheet of its own, so Start
                // always moves.
                if (SumW > stdL.Width - StdList.ZapasW)
                {
                    Companovka comp = new Companovka(stdL);
                    if (i == Start) i++;
                  
                    for (int j = Start; j < i; j++)
                        comp.addPr(gr.profiles[j]);

                    comp.list = stdL;
                    Start = i;
                    res.Add(comp);

                    return true;
                }
            }

            return false;
        }
        public static void CreateList(GrProfil gr, Rectangle[] FList, Rectangle FMax)
        {

            // Result 0 means all profiles fit on one sheet, 1 means the total width is zero and
            // nothing is added, and -1 means no sheet of the family is wide enough.
            int res = Add_local_list(FList, gr, 0, gr.profiles.Length, comp);
            if (res == 0) return;
            if (res == -1)
            {
                int j = 0;
                while (FullList(ref j, gr, FMax, ref comp)) ;
                Add_local_list(FList, gr, j, gr.profiles.Length, comp);
            }





        }
        public static int Add_local_list(Rectangle[] STDL, GrProfil gr, int St, int End, List<Companovka> comp)
        {
            SizeF s = gr.Gabarit(St, End);

            // This also holds for an empty range, so nothing is added when there are no profiles.
            if (s.Width == 0) return 1;

            foreach (var ls in STDL)
            {
                // The comparison is strict, so a total of 500 needs a sheet wider than 540. From
                // LA4, A4 (210) is passed over and A4_3 (630) is taken.
                if (s.Width + StdList.ZapasW < ls.Width)
                {
                    Companovka comp1 = new Companovka(ls);
                    for (int i = St; i < End; i++)
                        comp1.addPr(gr.profiles[i]);
                    comp1.list = ls;
                    comp.Add(comp1);
                    return 0;
                }
            }
            return -1;
        }
        public static void Exceute(GrProfil gr)
        {

            if (gr == null) return;
            if (gr.profiles == null) return;

            comp = new List<Companovka>();
            // Sheet families are tried from A4 upward, using the base sheet height minus ZapasH.
            // Below 222 takes A4, below 345 A3, below 519 A2, below 766 A1 and below 1114 A0, so a
            // height of 300 lands in A3. Taller profiles produce no layout and comp stays empty.
            float H = gr.Gabarit(0, gr.profiles.Length).Height;
            if (H < StdList.A4.Height - StdList.ZapasH)
            {

                CreateList(gr, StdList.LA4, StdList.A4_8);
                return;
            }
            if (H < StdList.A3.Height - StdList.ZapasH)
            {
                CreateList(gr, StdList.LA3, StdList.A3_7);
                return;
            }
            if (H < StdList.A2.Height - StdList.ZapasH)
            {
                CreateList(gr, StdList.LA2, StdList.A2_5);
                return;
            }

            if (H < StdList.A1.Height - StdList.ZapasH)
            {
                CreateList(gr, StdList.LA1, StdList.A1_4);
                return;
            }
            if (H < StdList.A0.Height - StdList.ZapasH)
            {
                CreateList(gr, StdList.LA0, StdList.A0_3);
                return;
            }



        }

    }
}
