using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;

namespace milania
{
    /// <summary>
    /// Raised letters of the 3D covers.
    /// </summary>
    internal static class cyteria_alphavit
    {
        /// <summary>
        /// The text centred on the origin, raised by h; the letters are 12h high, so at the
        /// covers' h of 5 they fit the central ring of radius 92.
        /// </summary>
        public static Entity[] Text3d(string s, double h)
        {
            DBText t = new DBText();
            t.TextString = s;
            t.Height = 12 * h;
            t.Thickness = h;
            t.HorizontalMode = TextHorizontalMode.TextMid;
            t.AlignmentPoint = Point3d.Origin;
            return new Entity[] { t };
        }

        /// <summary>
        /// The entities as the block name, inserted at the origin.
        /// </summary>
        public static BlockReference ToBlkRef(Entity[] ents, string name)
        {
            return acad_lib.CREATE_BLOCK_ELEMENTS(ents, name, Point3d.Origin);
        }
    }
}
