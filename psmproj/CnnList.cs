/*
 * A list of the segments meeting at a node, whose cAdd skips a segment when one already listed has
 * exactly the same start and base plan coordinates.
 */
using obmevel.psm_knl.psm_Kernel;
using System.Collections.Generic;

namespace psm_proj
{
    public class CnnList : List<Communic>
    {


        public void cAdd(Communic c)
        {
            bool isEmpty = Count == 0;
            if(!isEmpty)
            {
                // Endpoints are compared in order with exact double equality, so the same segment
                // stored reversed counts as new.
                Communic cn = this.Find(x => x.AXE.PlanSegment.x == c.AXE.PlanSegment.x
                                && x.AXE.PlanSegment.y == c.AXE.PlanSegment.y
                                && x.AXE.PlanSegment.GetBase().x == c.AXE.PlanSegment.GetBase().x
                                && x.AXE.PlanSegment.GetBase().y == c.AXE.PlanSegment.GetBase().y);
                
                if(cn == null) this.Add(c);
            }
            else this.Add(c);
        }

    }
}
