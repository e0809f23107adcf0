/*
 * Holds a rectangular range set by two corner points, and map metadata that gets a new GUID on
 * creation; both print as pipe-separated text.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace psm_proj
{
    public class psm_Range
    {
        public Point min;
        public Point max;
        public psm_Range(Point _min,Point _max)
        {
            min = _min;
            max = _max;
        }
        public override string ToString()
        {
            // Corners (1,2) and (3,4) print as 1|2|3|4.
            return this.min.X.ToString() + "|" + this.min.Y.ToString() +
                   "|" + max.X.ToString() + "|" + max.Y.ToString();
        }
    }
    public class Map_Data
    {
        public string ID;
        public string SystemCoord;
        public PointF NetRange;
        public override string ToString()
        {
            return ID+"|"+NetRange.ToString();
        }
        public Map_Data()
        {
            // Each instance gets a new random GUID string as its ID.
            ID = Guid.NewGuid().ToString();
        }
        public void save(string fn)
        {
            string st = ToString();
        }
        public void Find_Region_From_Server(string fn)
        {

        }
    }
}
