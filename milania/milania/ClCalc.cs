/*
 * Turns the routes in trss into a flow network and splits it into schemes. init_data makes one
 * Potok per communication of every route, and one Node per endpoint position, matching positions
 * by coordinates rounded to 4 decimals. Сalc rebuilds that state, lets isValid check the nodes,
 * then starts a Shema_VDS from each Potok whose n2 has no output. The lists are static and shared,
 * so trss must be assigned before Сalc, and each run replaces nds, pts and shems.
 */
using System;
using System.Windows.Forms;
using System.Collections.Generic;
using obmevel.psm_knl;
using milevo;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Colors;

namespace milania
{
    class pos_Uchastok
    {
        public psm_Kernel.piket p1;
        public psm_Kernel.piket p2;
    }
    class pos_poper
    {
        public psm_Kernel.piket p;
        public double _otkos, _wR, _wL, _wverh;
        public pos_poper(psm_Kernel.piket p)
        {
        }
        public Polyline LineZem()
        {
            Polyline plz = new Polyline();
            return plz;
        }
    }




    class psm_pos 
    {
        public psm_Kernel.Trassa trs;
        public List<pos_Uchastok> intervals;

        public psm_pos(psm_Kernel.Trassa trs)
        {
           
        }
    }
   

    public struct point2d
    {
        public double x, y;
        public point2d(double x, double y) { this.x = x; this.y = y; }
        public point2d(psm_Kernel.piket p)
        { this.x = ((psm_atm.obmevel.psm_point2d)p).x; this.y = ((psm_atm.obmevel.psm_point2d)p).y; }
        /// <summary>
        /// Rounds each coordinate to r decimals before comparing, so nearness alone does not
        /// decide. With r = 4, 1.00004 matches 1.00001 (both become 1.0000) but not the nearer
        /// 1.00006 (which becomes 1.0001).
        /// </summary>
        public bool isEqual(point2d pos, int r = 4)
        {
            return Math.Round(pos.x, r) == Math.Round(x, r) && Math.Round(pos.y, r) == Math.Round(y, r);
        }
    }

    public static class ManagerData_VDS
    {
        public static void init_data()
        {
            if (trss == null) return;
            nds = new List<Node>();
            pts = new List<Potok>();

            foreach (psm_Kernel.Trassa tr in trss)
            {
                foreach (psm_Kernel.Communic cm in tr.Trubs)
                {
                    pts.Add(new Potok(cm));
                }
            }

            foreach (var pot in pts) { AddNode2(pot); }
        }

        public static List<psm_Kernel.Trassa> trss;
        public static List<Node> nds;
        public static List<Potok> pts;

        public static List<Shema_VDS> shems;
        public static void AddNode(point2d p)
        {

            // A point that matches an existing node adds nothing, so the first point seen at a
            // spot fixes the node's stored position.
            Node n = nds.Find(x => x.pos.isEqual(p));
            if (n == null) nds.Add(new Node(p));

        }
        public static void AddNode2(Potok pot)
        {
            AddNode(pot.start); AddNode(pot.end);
        }

        public static List<Potok> GetPntsEnds()
        {
            return pts.FindAll(x => x.n2.output == null);
        }
        public static int isValid()
        {
            // Stops at the first node whose GetOutput returns nonzero, and later nodes get neither
            // call.
            foreach (var nd in nds)
            {
                nd.GetInput(pts);
                int rs = nd.GetOutput(pts);
                if (rs != 0) return rs;
            }
            return 0;
        }
        public static void Сalc(ref string Report,int mode)
        {
            shems = new List<Shema_VDS>();
            init_data();
            int val = isValid();
            // Only code 1 ends the run with a message; any other nonzero code goes on to scheme
            // building and leaves Report untouched.
            if (val==1)
            {
                Report = "Один из узлов сети содержит более одного выходного потока";
                return;
            }
            List<Potok> ends = GetPntsEnds();
            if (ends.Count == 0) return;

            shems = new List<Shema_VDS>();
            int i = 1;

            string resultRep = "";
            foreach (Potok p in ends)
            {
                Shema_VDS shm = new Shema_VDS("Схема " + i, p);
                // A scheme that fails SetDefTime(5) or throws in SelectPotok is left out and uses
                // no number, so the names stay consecutive. An exception is shown in a message box
                // and the loop moves to the next end.
                if (shm.SetDefTime(5) == false) continue;

                try
                {
                  
                    shm.SelectPotok();
                   
                    shm.mode = mode;
                    resultRep += shm.Name + "Потоков = " + shm.pots.Count + "\r\n";
                    i++;
                    shems.Add(shm);
                }
                catch (Exception ex) { MessageBox.Show(ex.Message); }
            }

        }

    }
}
