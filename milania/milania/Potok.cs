/*
 * Potok is one directed flow segment from start to end. It is built either bare (S = 1) or from a
 * Communic, whose plan segment gives the points and whose Bassein_Area gives S. Once Node has set
 * n1 (start node) and n2 (end node), its methods walk that graph: they add area downstream, take
 * the latest inflow time and sum lengths down to the last segment.
 */
using System;
using System.Linq;
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;

namespace milania
{
    public class Potok
    {
        public string Report_TB;
        public string Report_ML;
        public double tStart;
        public Communic Mytrb;
        public double S;
        public int Level;
        public point2d start;
        public point2d end;
        public Node n1, n2;

        public string NameInterval()
        {
            string n = "!";
            string m = "!";
            var trb = Mytrb;

            if (trb != null)
            {
                n = trb.GET_COLODEC_OR_POINT_NAME(false);
                m = trb.GET_COLODEC_OR_POINT_NAME(true);
            }
            return n + "-" + m;
        }

        /// <summary>
        /// True when more than one segment flows into the start node; n1 must be set first.
        /// </summary>
        public bool IsNode() { return n1.input.Count > 1; }
        //Слить к нижнему потоку
        public bool OutPotok_plus_S()
        {
            // Adds this segment's Communic area to the segment below. Shema_VDS.Calc_S repeats
            // this level by level, so areas 2 and 3 feeding a segment of 1 leave it with 6.
            if (n2.output != null)
            {
                n2.output.Mytrb.Bassein_Area += Mytrb.Bassein_Area;
                return true;
            }
            return false;
        }
        //Начало равно началу
        public bool isEqual(Potok pot)
        {
            // Compares node positions, while isEuqal compares start and end points; both nodes
            // must be linked on both segments.
            return (n1.pos.isEqual(pot.n1.pos, 4)) && (n2.pos.isEqual(pot.n2.pos, 4));
        }
        //Создание пустого потока
        public Potok(point2d start, point2d end)
        {
            S = 1;
            Level = 0;
            n1 = n2 = null;
            this.start = start; this.end = end;
        }
        //Создание потока по траспорту
        public Potok(Communic trb)
        {
           Mytrb = trb;

            S = trb.Bassein_Area;
            Level = 0;
            n1 = n2 = null;

            //целевой шаблон - план кан.
            piket piet_start = trb.AXE.PlanSegment;
            // начало и конец потока
            start = new point2d(piet_start);
            end = new point2d(piet_start.GetBase());
        }
        
        /// <summary>
        /// A segment with no inflow keeps its own tStart. Otherwise it takes the largest tStart of
        /// its inputs and ignores its own, so inputs at 5 and 7.2 give 7.2.
        /// </summary>
        public double _tStart()
        {
            double time = 0;
            if (n1.input.Count == 0)
            {
                return tStart;
            }
            else
            {
                foreach (Potok p in n1.input) time = Math.Max(time, p.tStart);
            }
            return time;
        }

        public piket Center()
        {
            // The middle of the bounding box, which is also the midpoint of start and end.
            point2d mP = new point2d(Math.Min(start.x, end.x), Math.Min(start.y, end.y));
            point2d MP = new point2d(Math.Max(start.x, end.x), Math.Max(start.y, end.y));
            return new piket(mP.x + (MP.x - mP.x) / 2, mP.y + (MP.y - mP.y) / 2);
        }
        public bool isEuqal(Potok p)
        {
            return start.isEqual(p.start, 4) && end.isEqual(p.end, 4);
        }
        public double len()
        {
            // Measured between node positions, not between start and end.
            return Math.Sqrt((n1.pos.x - n2.pos.x) * (n1.pos.x - n2.pos.x) + (n1.pos.y - n2.pos.y) * (n1.pos.y - n2.pos.y));
        }
        public bool Stop()
        {
            return (n1.input.Count == 0);
        }
        public double maxLen()
        {
            double res = len();
            Node n2 = this.n2;
            // Follows output links until a node has none: lengths 10, 20 and 5 give 35.
            while (n2.output != null)
            {
                res += n2.output.len();
                n2 = n2.output.n2;
            }
            return res;
        }
    }
}
