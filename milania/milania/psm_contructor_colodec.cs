/*
 * Builds a well description from a type code, a height and an array of diameters. The type picks
 * the suffix added to the mark string. The type, height and diameters then pick the cover
 * diameter. The mark, a new element list and the cover diameter go into a dataCol value. The
 * struct's fields are private and are set only by its constructor.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.PlottingServices;
using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.GraphicsSystem;
using System.Windows;
using Autodesk.AutoCAD.BoundaryRepresentation;
using System.Windows.Forms;
using psm_knl;

namespace milania
{
    public static class psm_contructor_colodec
    {
        /// <summary>
        /// данные колодца
        /// </summary>
        public struct dataCol
        {
            string marka;
            List<string> Elements;
            int Diam;
            public dataCol(string name, List<string> elems, int DK)
            {
                this.marka = name;
                this.Elements = elems;
                this.Diam = DK;
            }
        }
        /// <summary>
        /// собрать колодец
        /// </summary>
        public static dataCol SelectColodec(int[] Diams, int type, int h)
        {
            //определить марку
            string marka = "КС";
            // Type codes 1 to 4 each add their own suffix; any other value leaves the prefix alone
            // and skips every diameter rule below.
            if (type == 1)
                marka += "Л-";
            if (type == 2)
                marka += "П-";
            if (type == 3)
                marka += "У1-";
            if (type == 4)
                marka += "У2-";
            // The cover size is raised step by step. Later checks overwrite earlier ones, so the
            // last matching rule wins.
            int DK = 700;//диаметр крышки
            if (h > 900)
                DK = 1000;
            // Types 1 and 3 read Diams[1] and type 2 reads Diams[0], so the array must hold enough
            // entries. Example: type 1, h = 1000, Diams = {1000, 500} gives 700, then 1000, and
            // finally 2000.
            if (type == 1)
            {
                if (Diams[1] > 600) DK = 1500;
                if (Diams[0] > 900) DK = 2000;
            }
            if (type == 2)
            {
                if (Diams[0] > 350) DK = 1500;
                if (Diams[0] > 700) DK = 2000;
            }
            // Type 3 gets 1500 for a second diameter of 500 or 600 to 700, and 2000 above 700.
            if (type == 3)
            {
                if (Diams[1] >= 600 && Diams[1] <= 700) DK = 1500;
                else if (Diams[1] == 500 && Diams[1] > 400) DK = 1500;
                if (Diams[1] > 700) DK = 2000;
            }

            List<string> Elems = new List<string>();
            return new dataCol(marka,Elems, DK);
        }
    }
}
