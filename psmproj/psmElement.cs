/*
 * Base for placed fittings: a plan position, sizes l and d that the drawing halves and divides by
 * 1000, a drawing, and attached connector elements in cnns. DRAW paints the element and then each
 * connector; CurrDist is the plain Euclidean plan distance used for hit tests.
 */
using System.Collections.Generic;
using obmevel.psm_knl.psm_Kernel;
namespace psm_proj
{
    public class psmElement
    {
        public piket pos;
        public bool free;
        public psmElementGraphics ElemImage;
        public int Num;
        public string Groupe;
        public int l;
        public int d;
        public Meneger.eType type;
        public List<psmElement> cnns;

        public void DRAW()
        {
            ElemImage.Draw();
            if (cnns !=null)
            foreach(var e in cnns)
            {
                e.ElemImage.Draw();
            }
        }

        /// <summary>
        /// Leaves ElemImage and cnns null, and DRAW fails until ElemImage is set.
        /// </summary>
        public psmElement() { }
        public psmElement(int l, int d, double ang, piket pos)
        {
            
            this.pos = pos;
            this.l = l;
            this.d = d;
            cnns = new List<psmElement>();
            // Built last, because psmElementGraphics reads pos, l and d from this element.
            ElemImage = new psmElementGraphics(this, ang, d);
        }

        public double CurrDist(piket pos)
        {
            return System.Math.Sqrt((pos.x - this.pos.x) * (pos.x - this.pos.x) + (pos.y - this.pos.y) * (pos.y - this.pos.y));
        }
    }
}
