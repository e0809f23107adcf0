/*
 * A straight pipe piece that, when built, looks up a flange template of its own diameter in
 * DataBase and attaches one flange at each end. FindConnector places a flange centre half the pipe
 * length plus half the flange length along the unrotated x axis, then rotates it about the pipe's
 * position by the pipe's angle.
 */
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;
using System;

namespace psm_proj
{ //  d-> -------- l --------<-d
    // --------------------------
    //                          .
    //          BASE POINT      .
    //                          .
    //  --------------------------

    public class psmPatrubok : psmElement
    {

        public psmPatrubok()
        {

        }

        public psmElement FindConnector (Meneger.eType tp, psmElement owner, int vectDraw, double ang)
        {
            // Any failure, such as DataBase not loaded or a template that is not a psmFlanec,
            // gives null and the flange is left out.
            try
            {
                psmElement e = DataBase.elems.Find(x => x.d == this.d && x.type == tp);
                if (e != null)
                {
                    int df = (e as psmFlanec).df;
                    // Owner at (0,0) with l=500, flange l=50 and vectDraw=-1 gives (-0.275, 0)
                    // before rotation.
                    piket pBaseNoRot = new piket(owner.pos.x + vectDraw * (owner.l + e.l) / 2000.0, owner.pos.y);
                    double rad = Math.PI * ang / 180;

                    piket pNew = Shema.RotatePnt(rad, owner.pos, pBaseNoRot);
                    return new psmFlanec(pNew, e.l, e.d, df, ang);
                }
                else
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

            // The left flange is added first, then the right one.
            psmElement e1 = FindConnector(Meneger.eType.Фланец, this, -1, ang);
            if (e1 != null) cnns.Add(e1);

            psmElement e2 = FindConnector(Meneger.eType.Фланец, this, 1, ang);
            if (e2 != null) cnns.Add(e2);
        }
    }
}
