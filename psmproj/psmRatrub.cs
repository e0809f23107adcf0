/*
 * An element type that only calls psmElement's parameterless constructor, leaving position, sizes
 * and drawing unset.
 */
using obmevel.psm_knl.psm_Kernel;

namespace psm_proj
{
    public class psmRatrub : psmElement
    {

        public psmRatrub()
        {

        }

    }
}
