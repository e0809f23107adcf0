/*
 * Links pikets that need a height to nearby text pikets through a square grid, and separately
 * builds a flow network of VDS schemes from trasses. psm_Regions sorts pikets into psm_Region
 * cells of rSize units, all held in the static Regs list until RegClear empties it. Scan with
 * asTxt true must run before FindText, which searches the 3×3 cells around each piket for the
 * nearest text within RP and draws a line to it. ManagerData_VDS turns every pipe of the static
 * trss list into a Potok, merges their endpoints into Nodes, checks each node and builds one
 * Shema_VDS per end flow.
 */
using System.Collections.Generic;
using obmevel.psm_knl.psm_Kernel;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using milevo;
using obmevel.psm_knl.psm_Global;
using System.Linq;

namespace milania
{


    /// <summary>
    /// One grid cell: pos is its whole-number cell index, not a coordinate, and the two lists hold
    /// the text pikets and the height-seeking pikets that fell into it.
    /// </summary>
    public class psm_Region
    {
        public point2d pos
        {
            get; set;

        }
        public List<piket> objsTxt;
        public List<piket> objsPik;
        public psm_Region(point2d posIndex)
        {
            pos = posIndex;
            objsTxt = new List<piket>();
            objsPik = new List<piket>();
        }

    }

    public static class psm_Regions
    {
        public static List<psm_Region> Regs;
        /// <summary>
        /// Cell edge in drawing units; GetIndexXY divides by it and addPlRect multiplies by it, so
        /// both depend on the same value.
        /// </summary>
        public static int rSize = 40;
        /// <summary>
        /// Read once when the class is first used, so psm_Vars.psmSettings must already be loaded
        /// (ProjMng.init does this), and later changes to DistFndText do not reach RP or R2.
        /// </summary>
        public static double RP = psm_Vars.psmSettings.DistFndText;
        public static double R2 = RP*RP;
        /// <summary>
        /// Truncates coordinate / rSize and moves negative coordinates one cell down, so they do
        /// not share cell 0 with positive ones: x = 50 gives 1 + 0 = 1, x = -10 gives -0 - 1 = -1,
        /// x = -50 gives -1 - 1 = -2.
        /// </summary>
        public static point2d GetIndexXY(piket p)
        {
            int xDir = p.x<0? -1:+1;
            int yDir = p.y < 0 ? -1 : +1;
            if(p.x>0) xDir = 0;
            if (p.y > 0) yDir = 0;

            return new point2d(System.Math.Truncate(p.x / rSize) + xDir, System.Math.Truncate(p.y / rSize) + yDir);
        }
        /// <summary>
        /// Empties the grid but keeps the list instance for the next Scan.
        /// </summary>
        public static void RegClear()
        {
            if (Regs != null)
                Regs.Clear();
        }

        /// <summary>
        /// With asTxt every piket goes to objsTxt; otherwise only pikets with NeedFindH go to
        /// objsPik. A cell is created the first time its index appears, and repeated scans add to
        /// existing cells until RegClear.
        /// </summary>
        public static void Scan(arrPikets piks,bool asTxt)
        {
                if (Regs == null)
                    Regs = new List<psm_Region>();
                foreach (piket p in piks)
                {
                    bool isValid = asTxt || ((!asTxt) && p.NeedFindH);
                    if (isValid)
                    {
                        point2d pi = GetIndexXY(p);
                        // Linear search with exact comparison; indices are a truncated value plus
                        // a whole number, so they compare exactly.
                        var r = Regs.Find(x => (x.pos.x == pi.x && x.pos.y == pi.y));
                        if(r==null)
                        {
                            r = new psm_Region(pi);
                            Regs.Add(r);
                        }
                        if (asTxt)
                            r.objsTxt.Add(p);
                        else
                            r.objsPik.Add(p);

                            
                    }
                }
        }
        /// <summary>
        /// For each piket with NeedFindH, takes the nearest text from its own and the eight
        /// neighbouring cells; on a match it stores a connecting line of color index 6 in AcadObj,
        /// copies the text's ID and H1 into the piket and removes that text from txt.
        /// </summary>
        public static void FindText(arrPikets piks, arrPikets txt)
        {
            foreach (piket p in piks)
            {
                if (p.NeedFindH)
                {
                    List<piket> txts = getRegionsText(p);
                    var minTxtPkt = FindMinText(txts, p);
                    if (minTxtPkt != null)
                    {
                        Line ln;
                        ln = new Line(new Point3d(((psm_point2d)p).x, ((psm_point2d)p).y,0), new Point3d(((psm_point2d)minTxtPkt).x, ((psm_point2d)minTxtPkt).y,0));
                        ln.ColorIndex = 6;
                          p.AcadObj = ln;
                        p.IDtext1 = minTxtPkt.ID;
                        p.H1 = minTxtPkt.H1;
                        txt.Remove(minTxtPkt);
                    }
                    
                }
            }
        }
        /// <summary>
        /// Orders candidates by Len2 to p and returns the first only if it lies below R2; an empty
        /// list or a nearest text at or beyond that gives null. With RP = 5, R2 = 25, so a text
        /// with Len2 = 30 is rejected.
        /// </summary>
        public static piket FindMinText(List<piket> txts, piket p)
        {
            var res =  from piket in txts
                       orderby piket.Len2(p) 
                       select piket;
            var res2 = res.ToList();
            if (res2.Count > 0)
            {
                if (res2[0].Len2(p) < R2)
                   return res2[0];
            }
            return null;
            

        }
        /// <summary>
        /// Gathers texts from the 3×3 block of cells around p's cell, so texts beyond the
        /// neighbouring cells are never returned even when RP exceeds rSize. Regs must already
        /// exist, so Scan has to run first.
        /// </summary>
        public static List<piket> getRegionsText(piket p)
        {
            point2d pi = GetIndexXY(p);
            int minX = (int)pi.x - 1;
            int minY = (int)pi.y - 1;
            int maxX = (int)pi.x + 1;
            int maxY = (int)pi.y + 1;
            var regs = Regs.FindAll(x => ((x.pos.x >= minX) && (x.pos.x <= maxX) && (x.pos.y >= minY) && (x.pos.y <= maxY)));
            List<piket> res = new List<piket>();
            if (regs != null)
            {
                foreach (var r in regs)
                {
                    res.AddRange(r.objsTxt);
                }
            }
            return res;
        }
        /// <summary>
        /// Outlines cell pi as a closed polyline of color index 3 from (x·rSize, y·rSize) to
        /// ((x+1)·rSize, (y+1)·rSize); inserting each vertex at index 0 only reverses vertex order.
        /// </summary>
        public static void addPlRect(point2d pi)
        {
            Polyline pl = new Polyline();
            pl.AddVertexAt(0, new Point2d(pi.x * rSize, pi.y * rSize), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d((pi.x + 1) * rSize, pi.y * rSize), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d((pi.x + 1) * rSize, (pi.y + 1) * rSize), 0, 0, 0);
            pl.AddVertexAt(0, new Point2d((pi.x) * rSize, (pi.y + 1) * rSize), 0, 0, 0);
            pl.Closed = true;
            pl.LineWeight = LineWeight.LineWeight040;
            pl.ColorIndex = 3;
            acad_Func.add_Ent(pl);
        }
    }

    public struct point2d
    {
        public double x;
        public double y;
        public point2d(double x,double y)
        {
            this.x = x;
            this.y = y;

        }
        public point2d(piket p)
        {
            this.x = p.x;
            this.y = p.y;
        }
        /// <summary>
        /// Rounds both positions to r decimals first, so at r = 4 the values 1.00004 and 1.0 match
        /// while 1.00006 rounds to 1.0001 and does not.
        /// </summary>
        public bool isEqual(point2d pos,int r=4)
        {
            return (System.Math.Round(pos.x, r) == System.Math.Round(this.x, r) && System.Math.Round(pos.y, r) == System.Math.Round(this.y, r));
        }
    }
    public static class ManagerData_VDS
    {
        /// <summary>
        /// Creates one Potok per pipe of every trasse, then registers both ends of each as nodes;
        /// when trss is null it returns without rebuilding nds and pts.
        /// </summary>
        public static void init_data()
        {
            if (trss == null) return;
            nds = new List<Node>();
            pts = new List<Potok>();
            foreach(Trassa tr in trss)
            {
                foreach(Communic c in tr.Trubs)
                {
                    Potok pot = new Potok(c);
                    pts.Add(pot);
                }
            }
            foreach(Potok p in pts)
            {
                AddNode2(p);
            }
        }
        /// <summary>
        /// Adds a node only when none lies at the same position to 4 decimals, so pipes meeting at
        /// a point share one node.
        /// </summary>
        public static void AddNode(point2d p)
        {
            Node n = nds.Find(x => x.pos.isEqual(p, 4));
            if(n==null)
            {
                nds.Add(new Node(p));
            }
        }
        public static void AddNode2(Potok pot)
        {
            AddNode(pot.start);
            AddNode(pot.end);            
        }
        public static List<Trassa> trss;
        public static List<Node> nds;
        public static List<Potok> pts;
        public static List<Shema_VDS> shems;
        /// <summary>
        /// Flows whose n2 has no output count as network ends; each becomes the root of one scheme
        /// in Сalc.
        /// </summary>
        public static List<Potok> GetPntsEnds()
        {
            return pts.FindAll(x => x.n2.output == null);
        }
        /// <summary>
        /// Lets each node gather its input and output flows from pts and stops at the first
        /// non-zero code from GetOutput; 0 means every node passed.
        /// </summary>
        public static int isValid()
        {
            foreach(Node nd in nds)
            {
                nd.GetInput(pts);
                int res = nd.GetOutput(pts);
                if(res!=0)
                {
                    return res;
                }
            }
            return 0;
        }
        /// <summary>
        /// Only a code of 1 from isValid aborts with the message that a node has more than one
        /// outgoing flow; other non-zero codes continue. No end flows leaves shems empty.
        /// </summary>
        public static void Сalc(ref string Report,int mode)
        {
            shems = new List<Shema_VDS>();
            init_data();
            int cnt = isValid();
            if(cnt==1)
            {
                Report ="Один из узлов сети содержит более одного выходного потока";
                return;
            }
            List<Potok> ends = GetPntsEnds();
            if(ends.Count==0) return;
            shems = new List<Shema_VDS>();
            int i = 1;
            string report = "";
            foreach(Potok pt in ends)
            {
                // i advances only when a scheme is kept, so kept schemes are numbered 1, 2, 3
                // without gaps.
                Shema_VDS s = new Shema_VDS("Схема "+i.ToString(), pt);
                if (s.SetDefTime(5))
                {
                    try
                    {
                        s.SelectPotok();
                        s.mode = mode;
                        report += s.Name +"Потоков = " + s.pots.Count.ToString()+"\r\n";
                        i++;
                        shems.Add(s);
                    }
                    catch(System.Exception ex)
                    {
                        // A failing scheme is shown in a message box and left out, and the loop
                        // goes on with the next end.
                        System.Windows.Forms.MessageBox.Show(ex.Message);
                    }
                }
                    
            }
        }


    }
    
}
