/*
 * Defines plan elements of a pipe scheme, each with a position, length l, diameter d, a graphics
 * object and a list of connected elements. A patrubok builds itself, then looks up a flange
 * template of matching diameter in DataBase.elems and places a new flange at each end, rotated
 * with the patrubok. DRAW draws an element and then its directly connected elements.
 */
using obmevel.psm_knl.psm_Kernel;
using System.Collections.Generic;

namespace psm_project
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
        /// <summary>
        /// Connected elements are drawn one level deep only; their own cnns are not drawn.
        /// </summary>
        public void DRAW()
        {
            ElemImage.Draw();
            if (cnns != null)
            {
                foreach (psmElement p in cnns)
                {
                    p.ElemImage.Draw();
                }
            }
        }
        /// <summary>
        /// Leaves cnns and ElemImage unset.
        /// </summary>
        public psmElement() { }
        /// <summary>
        /// The graphics object is built last because it reads pos, l and d from this element.
        /// </summary>
        public psmElement(int l, int d, double ang, piket pos)
        {
            this.pos = pos;
            this.l = l;
            this.d = d;
            cnns = new List<psmElement>();
            ElemImage = new psmElementGraphics(this, ang, d);
        }
        //расстояние от точки до элемента
        public double CurrDist(piket pos)
        {
            return System.Math.Sqrt(
            (pos.x - this.pos.x) * (pos.x - this.pos.x) + (pos.y - this.pos.y) * (pos.y - this.pos.y));
        }
    }
    public class psmRatrub : psmElement
    {
        public psmRatrub()
        {

        }
    }
    public class psmFlanec : psmElement
    {
        public int df;//диаметр патрубка, к которому привязан фланец
        /// <summary>
        /// The base constructor builds an image with angle 0 and width d, which is then replaced by
        /// one rotated by ang and drawn with df across.
        /// </summary>
        public psmFlanec(piket p, int l, int d, int df, double ang) : base(l, d, 0, p)
        {
            this.df = df;
            type = Meneger.eType.Фланец;
            ElemImage = new psmElementGraphics(this, ang, df);
        }
    }
    public class psmPatrubok : psmElement
    {
        public psmPatrubok()
        {
        }

        /// <summary>
        /// Finds a template of type tp with this element's diameter and offsets it along x from the
        /// owner by (owner.l + fl.l) / 2000, on the side given by vectDraw (-1 or 1). It then
        /// rotates the point by ang degrees about the owner; owner.l = 500 and fl.l = 20 give an
        /// offset of 0.26. Any exception, including a template that is not a psmFlanec, yields
        /// null.
        /// </summary>
        public psmElement FindConnector(Meneger.eType tp, psmElement owner, int vectDraw, double ang)
        {
            try
            {
                psmElement fl = DataBase.elems.Find(x => x.d == d && x.type == tp);
                if (fl != null)
                {
                    int diaFlantsa = (fl as psmFlanec).df;
                    piket pntFlanec = new piket(owner.pos.x + vectDraw * ((owner.l + fl.l) / 2000d), owner.pos.y);
                    double rad = System.Math.PI * ang / 180;
                    piket NewPnt = Shema.RotatePnt(rad, owner.pos, pntFlanec);
                    return new psmFlanec(NewPnt, fl.l, fl.d, diaFlantsa, ang);
                }
                return null;
            }
            catch
            {
                return null;
            }
        }
        public psmPatrubok(piket p, int l, int d, double ang) : base(l, d, ang, p)
        {
            ElemImage = new psmElementGraphics(this, ang, d);
            // cnns already exists because the base constructor created it; the flange on the -1
            // side is added before the one on the +1 side.
            psmElement flanec = FindConnector(Meneger.eType.Фланец, this, -1, ang);
            if (flanec != null)
            {
                cnns.Add(flanec);
            }

            psmElement flanec2 = FindConnector(Meneger.eType.Фланец, this, 1, ang);
            if (flanec2 != null)
            {
                cnns.Add(flanec2);
            }
        }
    }
}
