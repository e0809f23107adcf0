/*
 * Provides AutoCAD commands and a binary save and load format for triangulated surfaces. PSM_OVS
 * selects every entity, takes their combined extents, sweeps horizontal lines across them and
 * marks the outermost crossings on each line with small circles. PSM_TRG_SAVE and PSM_TRG_LOAD
 * pass the global point and triangle lists to psm_surface_model. Its save numbers each point by
 * its list index, stores second heights as extra points after the originals and writes triangles
 * as index triples. Its load rebuilds the points in that same numbering before resolving the
 * triples into triangles.
 */
using System.Collections.Generic;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using System;
using System.Linq;
using System.Text;
using milevo;
using System.IO;
using Autodesk.AutoCAD.DatabaseServices;
using Geometry = Autodesk.AutoCAD.Geometry;

using obmevel.psm_knl;

using System.Windows.Forms;


[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(milania.acad_cmd))]
[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(milania.psm_commands_test))]
namespace milania
{

    static class psm_ovs
    {
        /// <summary>
        /// Merges the geometric extents of every id that resolves to an entity into one XY box; ids
        /// for which get_obj_ByID leaves ent null are skipped, and Z is dropped. For boxes
        /// (0,0)-(2,1) and (1,-1)-(3,0) the result is (0,-1)-(3,1).
        /// </summary>
        public static  Extents2d getRange(ObjectId[] ids, Document doc)
        {
            // Start values are the opposite extremes, so the first entity's bounds replace them in
            // the Max and Min calls below.
            double minX = double.MaxValue;
            double minY = double.MaxValue;
            double maxX = double.MinValue;
            double maxY = double.MinValue;
            foreach (ObjectId id in ids) {
                Entity ent=null;
                acad_Func.get_obj_ByID(id,doc,ref ent);
                if(ent != null)
                {
                    
                    Extents3d ext = ent.GeometricExtents;
                    maxX = Math.Max(maxX, ext.MaxPoint.X);
                    minX = Math.Min(minX, ext.MinPoint.X);
                    maxY = Math.Max(maxY, ext.MaxPoint.Y);
                    minY = Math.Min(minY, ext.MinPoint.Y);
                }
            }
            return new Extents2d(minX,minY,maxX,maxY);
        }
    }
    public class acad_cmd
    {
        /// <summary>
        /// Sweeps the whole drawing with horizontal lines one unit apart, starting at the lowest Y
        /// of all entities, and marks the leftmost and rightmost crossing point on each line with a
        /// red circle of radius 0.1. With extents Y from 0 to 3.5 the lines run at 0, 1, 2 and 3; a
        /// line crossing entities at X = 4, 1 and 7 gets circles at X = 1 and X = 7.
        /// </summary>
        [CommandMethod("PSM_OVS")]


        public void COMMM_OVS()
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Autodesk.AutoCAD.EditorInput.PromptSelectionResult psr = doc.Editor.SelectAll();
            // Stops when the selection fails or yields no set, so getRange only runs on a real
            // selection.
            if (psr.Status != Autodesk.AutoCAD.EditorInput.PromptStatus.OK || psr.Value == null) return;
            Extents2d ext = psm_ovs.getRange(psr.Value.GetObjectIds(), doc);
            List<Entity> elems = new List<Entity>();
            // The step sets the sweep spacing in drawing units; a smaller step gives more lines
            // and more circles over the same extents.
            double step = 1.00;
            for (double y = ext.MinPoint.Y;y <= ext.MaxPoint.Y; y += step)
            {
                List<Geometry.Point3d> reslist = new List<Geometry.Point3d>();
                // The sweep line spans the full width of the extents at the current Y; it is only
                // used for intersection tests and is not put into elems.
                Line ln = new Line();
                ln.StartPoint = new Geometry.Point3d(ext.MinPoint.X, y,0);
                ln.EndPoint = new Geometry.Point3d(ext.MaxPoint.X, y, 0);
                // Every selected entity is tested against every sweep line, so the work grows with
                // entities times lines.
                foreach (ObjectId id in psr.Value.GetObjectIds())
                {
                    Entity ent = null;
                    acad_Func.get_obj_ByID(id, doc, ref ent);
                    Geometry.Point3dCollection ints = new Geometry.Point3dCollection();
                    // Crossing points are gathered only when cross_ent_pnts returns true, and the
                    // points from all entities on this line go into one list.
                    if (acad_Func.cross_ent_pnts(ln, ent, ref ints))
                    {
                        foreach (Geometry.Point3d pnt in ints)
                            reslist.Add(pnt);
                       
                    }
                }
                // At least two crossings are needed; a line that meets the drawing at a single
                // point gets no marks.
                if (reslist.Count > 1)
                {
                    double minx = reslist[0].X;
                    double maxx = reslist[0].X;
                    foreach (Geometry.Point3d pnt in reslist)
                    {
                        maxx = Math.Max(maxx, pnt.X);
                        minx = Math.Min(minx, pnt.X);
                    }
                    
                    Circle c = new Circle();
                    c.Radius = 0.1;
                    // The circle takes the first crossing's Y rather than the loop variable y.
                    c.Center = new Geometry.Point3d(minx, reslist[0].Y, 0);
                    // Colour index 1 is red in the AutoCAD colour palette.
                    c.ColorIndex = 1;
                    elems.Add(c);
                    Circle c2 = new Circle();
                    c2.Radius = 0.1;
                    c2.ColorIndex = 1;
                    c2.Center = new Geometry.Point3d(maxx, reslist[0].Y, 0);
                    elems.Add(c2);
                }
                

            }
            // All markers are handed to add_Ents in one call after the sweep ends, so nothing is
            // added if an earlier step throws.
            acad_Func.add_Ents(elems);

        }
    }

    /// <summary>
    /// Commands that save the global points and triangles to a fixed file path and load triangles
    /// from it back into the global triangle list.
    /// </summary>
    public class psm_commands_test
    {
        [CommandMethod("PSM_TRG_SAVE")]
        public void psm_command_save()
        {
            // Each save replaces the session list with a new empty one.
            source_data.ExistTrg = new List<psm_surface_model>();

            // Name and author are fixed strings here.
            psm_surface_model surface = new psm_surface_model("Съезд с дороги 1", "Иван Иванов");


               var piks = psm_Global.psm_Vars.mggtPiketsAll;
               var p = psm_Global.psm_Vars.Treangles;

               // Triangles go first and points second, matching save's parameter order (trgs,
               // piks).
               surface.save("C:\\WORK\\file.tpsm", p, piks);


        }
        [CommandMethod("PSM_TRG_LOAD")]
        public void psm_command_load()
        {
            var piks = psm_Global.psm_Vars.mggtPiketsAll;
            var p = psm_Global.psm_Vars.Treangles;
            // The global triangle list is emptied first, so the loaded triangles replace those in
            // memory; the global point list is left as it is.
            p.Clear();
            psm_surface_model surface = new psm_surface_model("Съезд с дороги 1", "Иван Иванов");

            // load appends its rebuilt triangles to this same list object.
            surface.load("C:\\WORK\\file.tpsm",ref p);
        }
    }
    /// <summary>
    /// File layout: name and author as length-prefixed strings, an 8-byte time and the point count.
    /// Each point follows as x, y and h1 floats, then the second-height count with an index and h2
    /// per entry. Last come the groups, each with name, colour, triangle count and three int
    /// indices per triangle.
    /// </summary>
    /// <summary>
    /// The surfaces of the existing ground saved in this session.
    /// </summary>
    public static class source_data
    {
        /// <summary>
        /// Stays null until PSM_TRG_SAVE assigns a new empty list.
        /// </summary>
        public static List<psm_surface_model> ExistTrg;
    }

    /// <summary>
    /// Holds the header fields and the intermediate lists that save fills before writing, and reads
    /// the same layout back in load.
    /// </summary>
    public class psm_surface_model
    {
        public string AutorName;
        public string NamePov;
        public DateTime dt;

        /// <summary>
        /// Filled by save with one entry per input point, in input order.
        /// </summary>
        public List<psm_piket> piksSv;
        /// <summary>
        /// Second heights found by save; each entry records the original point index and the extra
        /// index it gets in the file.
        /// </summary>
        public List<refH2> refh;
        /// <summary>
        /// One group per distinct triangle colour, rebuilt on every save.
        /// </summary>
        public List<psm_claster_trgs> groupeTrgs;
        public psm_surface_model(string _namePov,string _Autor)
        {
            AutorName = _Autor;
            NamePov = _namePov;
        }
        /// <summary>
        /// Reads the file in the order save writes it and appends one triangle per stored index
        /// triple to pov. Points are first rebuilt into a local list indexed as in the file, so the
        /// triples resolve against the same numbering.
        /// </summary>
        public void load(string fn, ref psm_Kernel.arrPikets pov)
        {
           using (BinaryReader reader = new BinaryReader(File.Open(fn, FileMode.Open)))
            {
                string NamePov = ReadString(reader);
                string Author = ReadString(reader);
                long md = reader.ReadInt64();
                DateTime date = DateTime.FromFileTime(md);
                // cnt is the number of original points; they take indices 0 to cnt-1 in the local
                // list.
                int cnt = reader.ReadInt32();
                psm_Kernel.arrPikets pks = new psm_Kernel.arrPikets();
                for (int i = 0; i < cnt; i++)
                {
                    float x = reader.ReadSingle();
                    float y = reader.ReadSingle();
                    float H1 = reader.ReadSingle();
                    psm_piket p = new psm_piket(new psm_point2d_sv(x,y),H1,null);
                    // Each stored point becomes a kernel piket with h1 as its first height under a
                    // fixed description label; a stored h1 of -999 is what save writes for a point
                    // without H1.
                    pks.Add(new psm_Kernel.piket((double)p.pos.x, (double)p.pos.y, new psm_Kernel.descrH((double)p.h1, "не определен"), null, null, null, "", false));
                    
                }
                int cntrh = reader.ReadInt32();
                for (int i = 0; i < cntrh; i++)
                {
                    int ref1 = reader.ReadInt32();
                    float h1 = reader.ReadSingle();
                    // Each second height is attached as H2 to its original point and also appended
                    // as a separate piket at the same x and y with that height as its first
                    // height. Appended pikets take indices cnt, cnt+1 and so on in record order,
                    // the same numbers save hands out through piks.Count + cntAddPic: with 10
                    // points and second heights on points 3 and 7, the extras are 10 and 11.
                    pks[ref1].H2 = new psm_Kernel.descrH((double)h1, "не определен");
                    pks.Add(new psm_Kernel.piket(pks[ref1].x, pks[ref1].y, new psm_Kernel.descrH((double)h1, "не определен"), null, null, null, "", false));
                }
                int cntgroups = reader.ReadInt32();
                for (int i = 0; i < cntgroups; i++)
                {
                    string namegroup = ReadString(reader);
                    int color = reader.ReadInt32();
                    psm_claster_trgs clst = new psm_claster_trgs(color,namegroup);
                    int cnttrgs = reader.ReadInt32();
                    for (int j = 0; j < cnttrgs; j++)
                    {
                        int p1 = reader.ReadInt32();
                        int p2 = reader.ReadInt32();
                        int p3 = reader.ReadInt32();
                        // A triangle is a copy of its first vertex with copies of the other two
                        // added to it, while save reads a triangle's vertices as the picket, its
                        // GetBase and that one's GetBase.
                        psm_Kernel.piket t = pks[p1].Copy(true);
                        t.Add(pks[p2].Copy(true));
                        t.Add(pks[p3].Copy(true));
                        pov.Add(t);
                        

                    }
                }
            }
            // The message reports the total size of pov, including any triangles it already held.
            MessageBox.Show("trgs.count = "+pov.Count);
        }
        /// <summary>
        /// Maps a triangle vertex to its file index: the picket with the same ID is found in piks
        /// and its Name, which save set to its list index, is parsed back to an int. A vertex whose
        /// MasterH is 1 is redirected to the extra point made for that picket's second height when
        /// refh has one; with point 3 carrying H2 at extra index 10, a MasterH 1 vertex of point 3
        /// yields 10 and any other yields 3.
        /// </summary>
        public int getIndex(psm_Kernel.arrPikets piks ,psm_Kernel.piket vertex)
        {
            psm_Kernel.piket p = piks.FindById(vertex.ID);
            // Needs save's naming pass to have run on piks first; Convert.ToInt32 throws
            // FormatException for a Name that is not a number.
            int index = Convert.ToInt32(p.Name);
            
            if(vertex.MasterH == 1)
            {
                // это контукт с другим сеччением поверхности
                refH2 rf = refh.Find(x => x.refOtm == index );
                if (rf != null)
                    return rf.index;
            }
            return index;
        }
        /// <summary>
        /// Writes a byte-length prefix, not a character count, then the bytes; ReadString undoes
        /// it, and both rely on Encoding.Default, which depends on the runtime and system settings.
        /// </summary>
        public void WriteString(BinaryWriter writer, string val)
        {
            byte[] bytes = Encoding.Default.GetBytes(val);
            writer.Write(bytes.Length);
            writer.Write(bytes);
        }
        public string ReadString(BinaryReader reader)
        {
            // The prefix gives how many bytes to read; ReadBytes returns fewer if the stream ends
            // early.
            int v = reader.ReadInt32();
            byte[] data = reader.ReadBytes(v);
            return Encoding.Default.GetString(data);
        }
        /// <summary>
        /// Builds the file numbering from piks, groups triangles by colour, then writes header,
        /// points, second heights and groups in the order load reads them. It also overwrites every
        /// picket's Name in piks with its index, which getIndex depends on.
        /// </summary>
        public void save(string fn, psm_Kernel.arrPikets trgs, psm_Kernel.arrPikets piks,bool asRed=false)
        {
            if (piksSv == null) piksSv = new List<psm_piket>();
            if (refh == null) refh = new List<refH2>();
            
                int cntAddPic = 0; // счетчике дополнительных контактных

                for (int i = 0;i<piks.Count;i++)
                {
                    psm_point2d_sv pos = new psm_point2d_sv((float)piks[i].x, (float)piks[i].y);
                    refH2 rf = null;
                    if (piks[i].H2 != null)
                    {
                        // A picket with H2 gets an extra index after all originals: with 10
                        // pikets, the first two such pikets get 10 and 11, since the
                        // post-increment hands out the current count before advancing.
                        rf = new refH2(i, (float)piks[i].H2.H, piks.Count + cntAddPic++);
                        refh.Add(rf);
                       

                    }
                    // A picket without H1 is written with h1 = -999.
                    float h1 = -999.0f;
                    if (piks[i].H1 != null)
                        h1 = (float)piks[i].H1.H;
                    // getIndex parses this Name back, so it must be set before the triangle loop
                    // below.
                    piks[i].Name = i.ToString();
                    piksSv.Add(new psm_piket(pos,h1,rf));

                }
            groupeTrgs = new List<psm_claster_trgs>();
            // Distinct colours in order of first appearance; each becomes one group named noname.
            var result = trgs.GroupBy(x => x.GroupeColor).Select(x => x.Key).ToList();
            foreach (int clr in result)
            {
                    // FindAll scans all triangles once per colour.
                    List<psm_Kernel.piket> ps = trgs.FindAll(x => x.GroupeColor == clr);
                    psm_claster_trgs clstr = new psm_claster_trgs(clr,"noname");
                    clstr.trgs = new List<psm_trg>();
                    foreach (psm_Kernel.piket p in ps)
                    {
                        // The three vertex indices come from the picket itself, its base and its
                        // base's base.
                        int ind = getIndex(piks, p);                        
                        int ind2 = getIndex(piks, p.GetBase());
                        int ind3 = getIndex(piks, p.GetBase().GetBase());
                        psm_trg t = new psm_trg(ind, ind2, ind3);   
                        clstr.trgs.Add(t);
                    }
                    groupeTrgs.Add(clstr);
                
            }
            {
                // OpenOrCreate opens an existing file without truncating it, and the writer starts
                // at offset 0.
                using (BinaryWriter writer = new BinaryWriter(File.Open(fn, FileMode.OpenOrCreate)))
                {
                    WriteString(writer, NamePov);
                    WriteString(writer, AutorName);
                    writer.Write(dt.ToBinary());
                    writer.Write(piksSv.Count);
                    foreach (psm_piket p in piksSv)
                    {
                        writer.Write(p.pos.x);
                        writer.Write(p.pos.y);
                        writer.Write(p.h1);
                    }
                    // Second heights follow all points as index and height pairs; their extra
                    // indices are not written and come back on load from record order.
                    writer.Write(refh.Count);
                    foreach(refH2 r2 in refh)
                    {
                        writer.Write(r2.refOtm);
                        writer.Write(r2.h2);
                    }
                    writer.Write(groupeTrgs.Count);
                    foreach (psm_claster_trgs g in groupeTrgs)
                    {
                        WriteString(writer, g.namePokr);
                        writer.Write(g.color);
                        writer.Write(g.trgs.Count);
                        foreach(psm_trg t in g.trgs)
                        {
                            writer.Write(t.filepos1);
                            writer.Write(t.filepos2);
                            writer.Write(t.filepos3);
                        }
                    }
                }
                
            }
            
        }

    }

    /// <summary>
    /// A colour group of triangles; trgs stays null until save fills it.
    /// </summary>
    public class psm_claster_trgs
    {
        public int color;
        public string namePokr;
        public List<psm_trg> trgs;
        public psm_claster_trgs(int clr,string name)
        {
            color = clr;
            namePokr = name;
        }

    }
    /// <summary>
    /// One point as written to the file; rfH2 is set only when the source picket has a second
    /// height.
    /// </summary>
    public class psm_piket
    {
        public refH2 rfH2;
        public psm_point2d_sv pos;
        public float h1;
        public psm_piket(psm_point2d_sv _pos,float _h1, refH2 _refh2)
        {
            pos = _pos;
            rfH2 = _refh2;
            h1 = _h1;
        }
        
    }

    /// <summary>
    /// Plan coordinates stored as float, so save narrows the picket's double x and y.
    /// </summary>
    public class psm_point2d_sv
    {
        public float x;
        public float y;
        public psm_point2d_sv(float _x,float _y)
        {
            x = _x;
            y = _y;
        }

    }
    /// <summary>
    /// Links an original point index (refOtm) to its second height and to the extra index (index)
    /// that height gets in the file numbering.
    /// </summary>
    public class refH2
    {
        public int refOtm;
        public float h2;
        public int index;
        public refH2(int _refOtm,float _h2,int index)
        {
            refOtm = _refOtm;
            h2 = _h2;
            this.index = index;
        }
    }

    /// <summary>
    /// Three indices into the file's point numbering, where values from the point count upward name
    /// the extra second-height points.
    /// </summary>
    public class psm_trg
    {
        public int filepos1;
        public int filepos2;
        public int filepos3;
        public psm_trg(int f1,int f2,int f3)
        {
            filepos1 = f1;
            filepos2 = f2;
            filepos3 = f3;
        }
    }


/// <summary>
/// A pair of pikets; psm_pos keeps a list of these.
/// </summary>
class pos_Uchastok
{
    public psm_Kernel.piket p1;
    public psm_Kernel.piket p2;

}
/// <summary>
/// Groups a picket with four double values; LineZem builds a new Polyline with no vertices.
/// </summary>
class pos_poper
{
    public psm_Kernel.piket p;
    public double _otkos;
    public double _wR;
    public double _wL;
    public double _wverh;
    public pos_poper(psm_Kernel.piket p)
    {

    }
    public Autodesk.AutoCAD.DatabaseServices.Polyline LineZem()
    {
        return new Autodesk.AutoCAD.DatabaseServices.Polyline();
    }
}
}
