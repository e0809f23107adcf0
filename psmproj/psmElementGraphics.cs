/*
 * Turns an element into a screen outline. The constructor lays out a closed rectangle of five plan
 * points around the element's position and rotates it by Angle degrees. Draw converts the points
 * to pixels through Shema's scale and origin and strokes them on Shema.gr with a small marker at
 * the position. Rotation happens only in RotateEle, so each call turns the points again.
 */
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;

namespace psm_proj
{
    public class psmElementGraphics
    {
        public List<piket> drawPnt;
        public double Angle;
        public psmElement Parent;

        public psmElementGraphics (psmElement par, double ang, int dDraw)
        {
            Angle = ang;
            Parent = par;
            PlanPoints(dDraw);
            RotateEle();
        }

 

        /// <summary>
        /// Height comes from _d when non-zero; l=500, h=100 at (10,5) spans x 9.75–10.25 and y
        /// 4.95–5.05, and the fifth point repeats the first to close the outline.
        /// </summary>
        public void PlanPoints(int _d = 0)
        {
            int h = Parent.d;
            int l = Parent.l;

            if (_d !=0) h = _d;

            piket p = Parent.pos;
            drawPnt = new List<piket>();
            drawPnt.Add(new piket(p.x - l / 2000.0, p.y - h / 2000.0));
            drawPnt.Add(new piket(p.x - l / 2000.0, p.y + h / 2000.0));
            drawPnt.Add(new piket(p.x + l / 2000.0, p.y + h / 2000.0));
            drawPnt.Add(new piket(p.x + l / 2000.0, p.y - h / 2000.0));
            drawPnt.Add(new piket(p.x - l / 2000.0, p.y - h / 2000.0));
        }

   
        /// <summary>
        /// Rotates pnt about Parent.pos by rad, as Shema.RotatePnt does; positive angles turn
        /// clockwise with y up. The passed point is left as it is.
        /// </summary>
        public piket RotatePnt(double rad, piket pnt)
        {
            return Shema.RotatePnt(rad, Parent.pos, pnt);
        }

        public void RotateEle()
        {
            double rad = Math.PI * Angle / 180;
            for (int i = 0; i < drawPnt.Count; i++)
            {
                drawPnt[i] = RotatePnt(rad, drawPnt[i]);
            }
        }

        public List<Point> CreateImageBuffer()
        {
            List<Point> pb = new List<Point>();
            foreach (var p in drawPnt)
            {
                // With m=100 and cPnt=(400,300), plan point (1,2) maps to pixel (500,100); the int
                // cast truncates.
                pb.Add(new Point((int)(Shema.cPnt.X + p.x * Shema.m), (int)(Shema.cPnt.Y - p.y * Shema.m)));
            }
            return pb;
        }

        public GraphicsPath CreateImagePolygone()
        {
            // Reads the points through Parent.ElemImage rather than this object; path type 0
            // starts the figure and 1 draws a line to each later point.
            List<Point> src = Parent.ElemImage.CreateImageBuffer();
            List<byte> flags = new List<byte>();
            flags.Add(0);
            for (int i = 1; i < src.Count; i++) flags.Add(1);
            
            return new GraphicsPath(src.ToArray(), flags.ToArray());
        }

        public void Draw()
        {
            var gp = CreateImagePolygone();
            Shema.gr.DrawPath(new Pen(Color.Black, 2), gp);

            // The marker is a circle 0.05 plan units across, centred on the element's position.
            Size s = new Size((int)(0.05 * Shema.m), (int)(0.05 * Shema.m));
            Point p = new Point((int)(Shema.cPnt.X + (Parent.pos.x) * Shema.m - s.Width / 2), (int)(Shema.cPnt.Y - (Parent.pos.y) * Shema.m - s.Height / 2));
            Rectangle r = new Rectangle(p, s);
            Shema.gr.DrawEllipse(Pens.Magenta, r);
        }
    }
}
