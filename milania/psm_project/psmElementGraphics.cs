/*
 * Turns an element into a closed, rotated rectangle in plan coordinates and draws it using the
 * shared Shema scale, origin and Graphics. The constructor computes the corners with PlanPoints
 * and then rotates them with RotateEle. Draw maps the corners to screen points, outlines them and
 * marks the element's position with a small circle.
 */
using obmevel.psm_knl.psm_Kernel;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace psm_project
{
    public class psmElementGraphics
    {
        public double Angle;
        public psmElement Parent;
        public List<piket> drawPnt;
        public psmElementGraphics(psmElement par, double ang, int dDraw)
        {
            Angle = ang;
            Parent = par;
            PlanPoints(dDraw);
            RotateEle();
        }
        /// <summary>
        /// The half-extents are the element's l over 2000 along x and its d (or _d when non-zero)
        /// over 2000 along y, and the first corner is repeated to close the outline. For l = 500
        /// and d = 100 the corners sit at x ± 0.25 and y ± 0.05.
        /// </summary>
        public void PlanPoints(int _d = 0)
        {
            int l = Parent.d;
            int d = Parent.l;
            if (_d != 0)
            {
                l = _d;
            }
            piket basePnt = Parent.pos;
            drawPnt = new List<piket>();
            drawPnt.Add(new piket(basePnt.x - d / 2000d, basePnt.y - l / 2000d));
            drawPnt.Add(new piket(basePnt.x - d / 2000d, basePnt.y + l / 2000d));
            drawPnt.Add(new piket(basePnt.x + d / 2000d, basePnt.y + l / 2000d));
            drawPnt.Add(new piket(basePnt.x + d / 2000d, basePnt.y - l / 2000d));
            drawPnt.Add(new piket(basePnt.x - d / 2000d, basePnt.y - l / 2000d));
        }
        /// <summary>
        /// Rotates clockwise by rad about the parent's position, using the same formula as
        /// Shema.RotatePnt.
        /// </summary>
        public piket RotatePnt(double rad, piket pnt)
        {
            pnt.x -= Parent.pos.x;
            pnt.y -= Parent.pos.y;
            double nx = pnt.x * System.Math.Cos(rad) + pnt.y * System.Math.Sin(rad);
            double ny = pnt.y * System.Math.Cos(rad) - pnt.x * System.Math.Sin(rad);
            nx += Parent.pos.x;
            ny += Parent.pos.y;
            return new piket(nx, ny);
        }
        public void RotateEle()
        {
            // Angle is stored in degrees and converted to radians once for all corners.
            double rad = System.Math.PI * Angle / 180;
            for (int i = 0; i < drawPnt.Count; i++)
            {
                drawPnt[i] = RotatePnt(rad, drawPnt[i]);
            }
        }
        public List<Point> CreateImageBuffer()
        {
            List<Point> pnts = new List<Point>();
            foreach (piket PNT in drawPnt)
            {
                // Screen y is cPnt.Y minus the scaled plan y because screen y grows downward.
                pnts.Add(new Point((int)(Shema.cPnt.X + PNT.x * Shema.m), (int)(Shema.cPnt.Y - PNT.y * Shema.m)));
            }
            return pnts;
        }
        public GraphicsPath CreateImagePolygone()
        {
            // Uses the buffer of the parent's current image, so a replaced image is the one drawn.
            List<Point> pnts = Parent.ElemImage.CreateImageBuffer();
            List<byte> bytes = new List<byte>();
            bytes.Add((byte)PathPointType.Start);
            // Each point after the first is joined by a straight segment, and the repeated first
            // corner closes the shape.
            for (int i = 1; i < pnts.Count; i++)
            {
                bytes.Add((byte)PathPointType.Line);
            }
            return new GraphicsPath(pnts.ToArray(), bytes.ToArray());
        }
        public void Draw()
        {
            GraphicsPath gp = CreateImagePolygone();
            Shema.gr.DrawPath(new Pen(Color.Black, 2), gp);
            // The position marker is a circle 0.05 plan units across, scaled to pixels and centred
            // on the element's position.
            Size sz = new Size((int)(0.05 * Shema.m), (int)(0.05 * Shema.m));

            Point pnt = new Point((int)(Shema.cPnt.X + Parent.pos.x * Shema.m - sz.Width / 2), (int)(Shema.cPnt.Y - Parent.pos.y * Shema.m - sz.Height / 2));
            Rectangle rect = new Rectangle(pnt, sz);
            Shema.gr.DrawEllipse(Pens.Magenta, rect);
        }
    }
}
