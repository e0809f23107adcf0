/*
 * Reads a block table record's comments in one Execute method.
 */
using Autodesk.AutoCAD.DatabaseServices;

namespace milania
{
    internal class psm_block_specif
    {
        public void Execute()
        {
            BlockTableRecord btr = null;
            // With btr null, the ?. operator skips Comments and yields null.
            string comment = btr?.Comments;
        }
    }
}
