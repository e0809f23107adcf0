/*
 * AutoCAD commands and helpers for loading survey pickets and drawing them. One command loads
 * settings if absent and then reloads all pickets. Another places recoloured, shifted copies of
 * picked entities. A third method turns triangle picket files into 3D faces on per-file layers.
 * OrnamentImage pairs a list of entities with a block name.
 */
using System;
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using System.IO;

using milevo;


[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(milania.acad_cmd_console))]
namespace milania
{
    public class acad_cmd_console
    {

        [CommandMethod("PSM_TEST_LOAD_PIKET")]
        public void COM_TEST_RELOAD_PIKET()
        {
            if (obmevel.psm_knl.psm_Global.psm_Vars.psmSettings==null)
            {
                // Settings are loaded only when none exist yet, before pickets are reloaded.
                obmevel.psm_knl.psm_Global.psm_Vars.psmSettings = obmevel.psm_knl.psm_function_system.sys_Load_Settings("4");
            }
            psm_Loader.Reload_all_pikets(true);
        }
        [CommandMethod("PSM_TEST_SET_COLOR")]
        public void COM_TEST_SET_COLOR()
        {
            int cl = 0;
            Entity ent=null;
            bool isOk = false;
            while (true)
            {
             acad_Func.get_ent("Укажите элемент", out isOk, out ent);
             // cl starts at 0, so copies get colour indices 0 through 256 (at most 257 copies)
             // before the loop ends; a failed selection ends it earlier.
             if (!isOk || cl > 256)
             {
              return;
             }
             Entity dent = ent.Clone() as Entity;
             // Each clone is shifted one unit along X from the picked entity, not from the
             // previous copy.
             dent.TransformBy(Matrix3d.Displacement(new Vector3d(1, 0, 0)));
             dent.ColorIndex = cl;
             acad_Func.add_Ent(dent);
            cl++;
            }
        }

        public bool isFileType(string s, string val)
        {
         s = s.ToUpper();
         // Compares the last four characters case-insensitively, so "survey.dxf" matches ".dxf"; a
         // string shorter than four characters makes Substring throw.
         return s.Substring(s.Length - 4, 4) == val.ToUpper();
        }

        public void PSM_LOAD_TRGS_FROM_SERVER(string[] files, obmevel.psm_knl.psm_Global.povType_ TypeZem, obmevel.psm_knl.psm_Kernel.piket Range)
         {
         List<Entity> ents = new List<Entity>();
         if (obmevel.psm_knl.psm_acad_Global.SRV_LDR==null)
         {
         return;
         }
         // cl is both the colour index for a file's faces and a value passed to LoadAsTrg; it
         // advances only for files that yield pickets.
         int cl = 1;
		  foreach (string pik_file in files)
		   {
		    // An exception skips the rest of that file, but faces already added to ents stay and
		    // are still drawn.
		    try
		    {
		     obmevel.psm_knl.psm_Kernel.arrPikets pks = new obmevel.psm_knl.psm_Kernel.arrPikets();
		     pks.LoadAsTrg(pik_file, Range, cl);
		     if (pks.Count > 0)
		     {
		      String AddlayerName = Path.GetFileName(pik_file);
				// Commas in the file name become underscores before it is used as the layer name.
				AddlayerName = AddlayerName.Replace(",", "_");
				acad_Func.acadnet_add_Layer(AddlayerName);
		      foreach (obmevel.psm_knl.psm_Kernel.piket pic in pks)
		       {
				Face ent = new Face();
				obmevel.psm_knl.psm_Kernel.piket pic_1 = pic.GetBase();
				obmevel.psm_knl.psm_Kernel.piket pic_2 = pic.GetBase().GetBase();
				// The picket and its two successive bases form the triangle; the fourth vertex
				// repeats the first to close the Face.
				ent.SetVertexAt(0, new Point3d(pic.x, pic.y, pic.H1.H)); //0
				ent.SetVertexAt(1, new Point3d(pic_1.x, pic_1.y, pic_1.H1.H)); //1
				ent.SetVertexAt(2, new Point3d(pic_2.x, pic_2.y, pic_2.H1.H)); //2
				ent.SetVertexAt(3, new Point3d(pic.x, pic.y, pic.H1.H)); //0
				ent.ColorIndex = cl;
				try
				{
				 // If the layer cannot be assigned, the face keeps its default layer.
				 ent.Layer = AddlayerName;
				}
				catch
				{
				}
				ents.Add(ent);
		       }
		     cl++;
		     }
		    }
		    catch
		    {
		    }
		   }
		  // Faces from every file are added together in one call after the loop.
		  acad_Func.add_Ents(ents, false);
         }

    }


	//==========================================
	public class OrnamentImage
    {
        public List<Entity> elems = new List<Entity>();
        public string nameBlk;
        public OrnamentImage(List<Entity> items, string name)
        {
            // The constructor copies the given entities into its own list, so later changes to the
            // passed list are not reflected.
            elems.AddRange(items);
            nameBlk = name;
        }

		public OrnamentImage(Entity []  items, string name)
        {
            elems.AddRange(items);
            nameBlk = name;
        }

	}
}
