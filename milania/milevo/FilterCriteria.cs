/*
 * Carries lists of layers, element types, block names and attribute tags plus two point ranges;
 * ValidObj returns false for every entity.
 */
using System.Collections.Generic;
using obmevel.psm_knl;

namespace milevo
{
    public class FilterCriteria
    { 
        public List<string> Layers;
        public List<string> ElemTypes;
        public List<string> BlockNames;
        public List<string> AttrTags;
        public milania.point2d RangeArea;
        public milania.point2d RangePiket;

        public bool ValidObj(Autodesk.AutoCAD.DatabaseServices.Entity e)
        {
            return false;
        }
    }
}
