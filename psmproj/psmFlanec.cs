/*
 * A flange drawn with height df instead of d: its constructor replaces the base class's unrotated
 * drawing with one turned by ang.
 */
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;

namespace psm_proj
{
    public class psmFlanec : psmElement
    {
        public int df; //Диаметр фланца

        public psmFlanec(piket p, int l, int d, int df, double ang) : base(l, d, 0, p)
        {
            this.df = df;
            type = Meneger.eType.Фланец;
            ElemImage = new psmElementGraphics(this, ang, df);

        }
    }
}
