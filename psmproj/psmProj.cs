/*
 * Keeps a registry of project headers in a binary main.PREG file and turns the solution files of
 * each project into cells holding BIM models of trassas. HeaderProj.GetCountProjCells walks a
 * project folder tree and records every PROJ.PSLN path in Files. Proj.loadSolutions then needs
 * that filled list: it unpacks and parses each file into one ProjCell with one model. BIM_Model
 * builds a material specification by summing pipe lengths per material and diameter, numbering
 * entries from a counter the caller owns. ProjMng loads settings and the global database on
 * construction and reads and writes the header list.
 */
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Global;
using obmevel.psm_knl.psm_Kernel;
using psm_atm.obmevel;
using System;
using System.Collections.Generic;
using System.Data.SqlTypes;
using System.IO;
using System.Linq;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;

namespace psm_proj
{
    /// <summary>
    /// The constructor stores the given list itself, so later changes to that list show up in data.
    /// </summary>
    [Serializable]
    public class anc_Surface
    {
        public string name;//AAHH-XXXX
        public string color;//3 целочисленных до 255
        public string type;//свой - память, проект, справка
        public string pokr;//unicode обрамление символов |~~~~|
        public List<piket> data;
        public anc_Surface(List<piket> trg)
        { data = trg; }
    }
    /// <summary>
    /// data may hold any objects, but Add_Materials reads only the Trassa items; specif is the
    /// summed specification and local the list of materials by location.
    /// </summary>
    [Serializable]
    public class BIM_Model
    {
        public string SourceFileName;
        public string PublicFileName;
        public List<Object> data;
        public List<InfoMaterials> specif;
        public List<InfoMaterials> local;
        public BIM_Model()
        {
            specif = new List<InfoMaterials>();
            local = new List<InfoMaterials>();
            data = new List<object>();
        }
        /// <summary>
        /// The trassas are appended to data; a null list makes AddRange throw.
        /// </summary>
        public BIM_Model(List<Trassa> trss)
        {
            specif = new List<InfoMaterials>();
            local = new List<InfoMaterials>();
            data = new List<object>(); data.AddRange(trss);
        }
        /// <summary>
        /// LocPos is a running counter owned by the caller and advances only when a new name
        /// appears, so repeated materials reuse their first number. From LocPos 5, adding A, B,
        /// then A numbers A as 5 and B as 6, gives the second A location 5, and leaves LocPos at 7.
        /// </summary>
        public void Add_Local_Material(string mater, ref int LocPos, double x1, string trsName)
        {
            InfoMaterials ims = local.Find(m => m.name == mater); //Найти в локальном списке наименований
            LocationsPos x = null;
            if (ims == null)//Если не найден мат-л в локальном списке то создать новый материал
            {
                x = new LocationsPos(x1, trsName, LocPos);
                ims = new InfoMaterials(mater, LocPos);
                ims.Locations.Add(x);
                local.Add(ims);
                LocPos++;
            }
            else
            {
                x = new LocationsPos(x1, trsName, ims.NumPos);
                ims.Locations.Add(x);
            }
        }
        /// <summary>
        /// Only category code 1 does anything. Keys are the material and the diameter text joined
        /// by a tab, compared case-insensitively after trimming; pos is the caller's counter for
        /// new specification entries.
        /// </summary>
        public void Add_Materials(int CodeCategiria, ref int pos)
        {
            if (data == null) return;
            if (CodeCategiria == 1)
            {
                foreach (Object o in data)
                {
                    if (o is Trassa)
                    {
                        Trassa trs0 = o as Trassa;
                        foreach (Communic c in trs0.Trubs)
                        {
                            string MSpecif = c.Mater + '\t'+ c.ShowDiam(false);
                            InfoMaterials ims = specif.Find(x => x.name.ToUpper().Trim() == MSpecif.ToUpper().Trim());
                            double pipeLen = trs0.LEN_T1_T2(c, c);
                            // Pipes sharing a key add their lengths: pipes of 10 and 2.5 under one
                            // key give Count 12.5 and take a single position number.
                            if (ims == null)//добавить в спецификацию новый материал
                            {
                                ims = new InfoMaterials(MSpecif, pos);
                                pos++;
                                ims.Count = pipeLen;
                                specif.Add(ims);
                            }
                            else //увеличить количество материала в спецификации
                                ims.Count += pipeLen;
                        }
                    }
                }
                // Sorting comes after numbering, so NumPos values keep first-seen order while the
                // list itself is alphabetical.
                specif = specif.OrderBy(InfoMaterials => InfoMaterials.name).ToList();
            }
        }
    }
    /// <summary>
    /// x1 and trsName together identify a location; NumPos is the position number it was given.
    /// </summary>
    public class LocationsPos//Клас инфы о положении конкретного материала
    {
        public double x1;
        public string trsName;
        public int NumPos;
        public LocationsPos(double _x1,string _trsName,int locPos)
        { x1 = _x1; trsName = _trsName; NumPos=locPos; }
    }
    public class infoUnit
    {

        public string Name;
        public double Count;
       public infoUnit(string n,double cnt)
        { Name = n; Count = cnt; }
    }
    public class InfoMaterials//Клас инфы о материале и его количество по проекту 
    {
        public List<LocationsPos> Locations;
        public int NumPos;
        public string name;
        public double Count;
        public string EdIzm;
        public InfoMaterials(string mater,int pos)
        {
            name = mater;
            NumPos = pos;
            Locations = new List<LocationsPos>();
        }
        /// <summary>
        /// Exact, case-sensitive name match; the first match wins, and -1 means absent.
        /// </summary>
        public static int GetPosByName(List<InfoMaterials> ims, string Name)
        {
            InfoMaterials a = ims.Find(x => x.name == Name);
            if (a != null)return a.NumPos;
            return -1;
        }
        /// <summary>
        /// Returns the number stored on the matching location, not the material's own NumPos, and
        /// -1 when the material or location is missing. x1 is compared with exact double equality,
        /// so it must be the very value that was stored.
        /// </summary>
        public static int Get_Position_Profil_Specif_Mater(List<InfoMaterials> ims,string NameMater,double _x1,string _trsName)
        {
            InfoMaterials a = ims.Find(x => x.name == NameMater);
            int numPos = a==null?-1:a.NumPos;
            if (numPos != -1)
            {
                LocationsPos rv = a.Locations.Find(x => x.x1 == _x1 && x.trsName == _trsName);
                a.Report();
                if (rv != null) { return rv.NumPos; };
            }
            return -1;
        }
        public void Report()
        {
            string ss = "";
            foreach (LocationsPos x in Locations)
            {
                ss = ss + x.NumPos+") mat = "+name+". "+ x.trsName +" x1= " + x.x1.ToString() + '\n' + '\n';
            }

        }
    }
    [Serializable]
    public class ProjCell : Object
    {
        public string id;
        public string OrgName;
        public DateTime LastTime;
        public string NameDwgCell;
        public string AutorPublic;
        public string CmpName;
        public string FileDataCell;
        public List<BIM_Model> Models;
        
        /// <summary>
        /// Returns the data list of the first model whose first item is a Trassa, as the live list,
        /// or null when none qualifies. Models must be set beforehand, since iterating a null list
        /// throws.
        /// </summary>
        public List<Object> PrSolutions()
        {
            foreach(BIM_Model bm in Models)
            {
                if(bm.data!=null)
                {
                    if(bm.data.Count>0)
                    if (bm.data[0] is Trassa)
                    {
                        return bm.data;
                    }
                }
            }
            return null;
        }
        /// <summary>
        /// PublicFlags is read by index: characters 0, 1 and 2 decide whether author, company and
        /// organisation are kept, and any character other than '1' puts NODATA in their place.
        /// "101" keeps author and organisation and hides company; fewer than three characters make
        /// the indexing throw.
        /// </summary>
        public ProjCell(string id, string dwgName, string Autor, DateTime lt, string _CompName, 
                                               string _OrgName, string PublicFlags)
        {
            AutorPublic = (PublicFlags[0] == '1') ? Autor : GlobalData.NODATA;
            CmpName     = (PublicFlags[1] == '1') ? _CompName : GlobalData.NODATA;
            OrgName     = (PublicFlags[2] == '1') ? _OrgName : GlobalData.NODATA;
            LastTime    = lt;
            this.id = id;

            NameDwgCell = dwgName;
        }
        public string FileName(string RootZakaz)
        {
            // Root C:\Z with id 7 gives C:\Z\7\PROJ.PSLN.
            return RootZakaz + "\\" + id + "\\PROJ.PSLN";
        }
    }
    [Serializable]
    public class Proj
    {
        public string id;
        public string Name;                   //ПСКТ-00001-ФЛА-Кон.магистр
        public string PathRoot;               //С:/Заказы/Заказ1
        public DateTime PublicTime;
        public List<ProjCell> cells;
        /// <summary>
        /// Counts subdirectories at any depth under PathRoot that hold PROJ.PSLN, without checking
        /// the root itself, and replaces cells with an empty list as it goes. A missing PathRoot
        /// makes GetDirectories throw.
        /// </summary>
        public int GetCountProjCells()
        {
            int a = 0;
            cells = new List<ProjCell>();
            string[] array_di = Directory.GetDirectories(PathRoot,"*", SearchOption.AllDirectories);
            foreach(string di in array_di)
            {
                if (Directory.Exists(di))
                {
                    if(File.Exists(di+"\\PROJ.PSLN"))
                    {
                        a ++;

                    }
                }
            }
            return a;

        }
        public Proj(string Root)
        {
           PathRoot = Root;
        }
        public bool Load()
        {
            // The && stops early, so networks load only after surfaces succeed.
            return LoadSurf() && LoadNetWorks();
        }
        public bool loadPlan2D()
        {
            return true;
        }
        public bool LoadSurf()
        {
            return true;
        }
        public bool LoadNetWorks()
        {
            return true;
        }
        /// <summary>
        /// Rebuilds cells from h.Files, which HeaderProj.GetCountProjCells fills. Each readable
        /// file becomes one cell holding one model with its non-null trassas; missing files, and
        /// files that fail to unpack or parse, are skipped without adding anything.
        /// </summary>
        public void loadSolutions(HeaderProj h)
        {
            if (cells == null) cells = new List<ProjCell>(); else cells.Clear();

            foreach (string file in h.Files)
            {
                if (File.Exists(file))
                    {
                    try
                    {
                        DateTime dtNow = File.GetLastWriteTime(file);
                    string zip = File.ReadAllText(file);
                    string xml = TRS_FUNC.from_ZIP(zip);
                    Trasses Rts = TRS_FUNC.XmlToTrasses(xml);
                    // The file path serves as both cell id and author, and flags "111" keep
                    // author, company and organisation.
                    ProjCell pc = new ProjCell(file, @"c:\dwg.dwg", file, DateTime.Now, "comp", "Фирма", "111");
                    pc.Models = new List<BIM_Model>();
                    BIM_Model bm = new BIM_Model();
                    foreach (Trassa t in Rts)
                        if (t != null) bm.data.Add(t);
                    pc.Models.Add(bm);
                    cells.Add(pc);
                    }catch
                    {

                    }
                }
            }

        }
    }
    /// <summary>
    /// Each header gets a new GUID id on creation; Files holds full paths of its solution files.
    /// </summary>
    [Serializable]
    public class HeaderProj
    {
        public string name;
        public string id;
        public DateTime DateEdit;
        public List<string> Files;
        public HeaderProj(string _name,DateTime dt)
        {
            name = _name;
            id = Guid.NewGuid().ToString();
            DateEdit = dt;
            Files = new List<string>();
        }
        /// <summary>
        /// Same scan as Proj.GetCountProjCells, but also replaces Files with the paths found. A
        /// missing root returns 0 and leaves Files as it was.
        /// </summary>
        public int GetCountProjCells(string PathRoot)
        {
            int a = 0;
            if (Directory.Exists(PathRoot))
            {
                if (Files == null) Files = new List<string>(); else Files.Clear();
                string[] array_di = Directory.GetDirectories(PathRoot, "*", SearchOption.AllDirectories);
                foreach (string di in array_di)
                {
                    if (Directory.Exists(di))
                    {
                        if (File.Exists(di + "\\PROJ.PSLN"))
                        {
                            Files.Add(di + "\\PROJ.PSLN");
                            a++;

                        }
                    }
                }
            }
            return a;
        }

    }
    /// <summary>
    /// Types resolve by full name alone, ignoring the assembly, and only the four listed names
    /// pass; any other name throws SerializationException, which load turns into an empty list.
    /// </summary>
    internal sealed class HeaderProjBinder : SerializationBinder
    {
        private static readonly Type[] allowed =
        {
            typeof(List<HeaderProj>), typeof(HeaderProj), typeof(HeaderProj[]), typeof(List<string>)
        };
        public override Type BindToType(string assemblyName, string typeName)
        {
            foreach (Type t in allowed)
                if (t.FullName == typeName) return t;
            throw new SerializationException("Недопустимый тип: " + typeName);
        }
    }
    public class ProjMng
    {
        public List<HeaderProj> Heders;
        public List<Proj> Projs;
        public Settings sett;
        /// <summary>
        /// Creates the folder if needed, reads main.PREG, then either adds h or copies its edit
        /// date onto the stored header of the same name, whose id and file list stay unchanged.
        /// Returns the result of save.
        /// </summary>
        public bool UpdateListProj(string Path,HeaderProj h)
        {

                            if (!Directory.Exists(Path))
                    Directory.CreateDirectory(Path);
                string fn = Path + "\\" + "main.PREG";
                
                // This list is local, so the Heders field is left as it was.
                List<HeaderProj> Heders = load(fn);
                HeaderProj h1 = Heders.Find(x => x.name == h.name);
                if (h1 == null) Heders.Add(h);
                else
                {
                    h1.name = h.name;
                    h1.DateEdit = h.DateEdit;
                }
                return save(fn, Heders);
            
        }
        /// <summary>
        /// Returns whether the file exists after writing, or false on any exception.
        /// </summary>
        public bool save(string fn, List<HeaderProj> list)
        {
            try
            {
                using (FileStream fs = new FileStream(fn, FileMode.OpenOrCreate))
                {
                    BinaryFormatter formatter = new BinaryFormatter();
                    formatter.Serialize(fs, list);
                }
                return (File.Exists(fn));
            }
            catch
            {
                return false;
            }

        }
        /// <summary>
        /// Names come in stored order; an unreadable file gives an empty list.
        /// </summary>
        public List<string> ProjectListName(string fn)
        {
            List<string> list = new List<string>();
            List<HeaderProj> Pl = load(fn);
            if (Pl != null)
            {
                foreach (HeaderProj p in Pl) list.Add(p.name);
            }
            return list;
        }
        /// <summary>
        /// Any failure, including a type the binder rejects or a corrupt stream, gives an empty
        /// list rather than an exception. OpenOrCreate makes an empty file when none exists, and
        /// deserialising that empty stream fails, so a first run also returns an empty list.
        /// </summary>
        public List<HeaderProj> load(string fn)
        {
            List<HeaderProj> load = null;
            try
            {
                using (FileStream fs = new FileStream(fn, FileMode.OpenOrCreate))
                {
                    load = (List<HeaderProj>) new BinaryFormatter { Binder = new HeaderProjBinder() }.Deserialize(fs);
                   
                }
                return load;
            }
            catch
            {
                return new List<HeaderProj>();
            }
        }
        /// <summary>
        /// Every new ProjMng loads settings and the global database through init.
        /// </summary>
        public ProjMng()
        {
            init();
        }
        public Proj BuildingProjectFromCells()
        {
            return null;
        }
        /// <summary>
        /// Errors show in a message box instead of propagating. True means only that settings
        /// loaded, even when the database load after them failed.
        /// </summary>
        public bool init()
        {
            try
            {
                sett = psm_function_system.sys_Load_Settings();
                psm_Vars.GlobalDB_ = psm_function_system.sys_Load_DB(sett.GlobalFileNameDataBase);
            }
            catch(Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
            return (sett != null);
        }
    }
    /// <summary>
    /// NODATA is what ProjCell puts in fields its publication flags hide; EXTSOL matches the PSLN
    /// extension used in the folder scans.
    /// </summary>
    public static class GlobalData
    {
        public const string EXTSOL = "PSLN";
        public const string EXTBIM = "PBIM";
        public const string NODATA = "нет данных";
    }

}
