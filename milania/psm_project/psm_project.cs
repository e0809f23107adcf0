/*
 * Keeps a registry of projects and loads their solution files from disk.
 * HeaderProj.GetCountProjCells walks a root folder and records every PROJ.PSLN in its subfolders;
 * Proj.loadSolutions then reads those files, unzips their XML into trasses and wraps each file as
 * a ProjCell holding one BIM_Model. ProjMng stores HeaderProj records in main.PREG through
 * DataContractSerializer, adding or updating entries by name, and its constructor loads the global
 * settings and database that code such as psm_Regions reads.
 */
using System;
using System.IO;
using System.Collections.Generic;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using System.Runtime.Serialization;
using System.Windows.Forms;
using obmevel.psm_knl.psm_Kernel;

using milevo;
using obmevel.psm_knl.psm_Global;

using obmevel.psm_knl.psm_KernelGUI;

namespace psm_project
{
    [Serializable]
    public class ProjCell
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
        /// Returns the data of the first model whose first element is a Trassa; models with null or
        /// empty data are skipped, and null comes back when none qualifies.
        /// </summary>
        public List<object> PrSolutions()
        {
            foreach (var m in Models)
            {
                if(m.data!=null && m.data.Count>0)
                {
                    var t = m.data[0];
                    if (t is Trassa)
                        return m.data;
                }
            }
            return null;
        }
        public ProjCell(string id,string dwgName,string Autor,DateTime lt, 
            string _CompName, string _OrgName,string PublicFlags)//Если 1 программа публиует данные о путях и версиях дано если 0 то данных нет
        {
            // PublicFlags needs at least three characters; positions 0, 1 and 2 decide whether
            // author, computer name and organization are kept, so "101" keeps author and
            // organization only.
            this.AutorPublic = PublicFlags[0]=='1'?Autor:"нет данных";
            this.CmpName = PublicFlags[1] == '1' ? _CompName : "нет данных";
            this.OrgName = PublicFlags[2] == '1' ? _OrgName : "нет данных";
            this.LastTime = lt;
            this.id = id;            
            this.NameDwgCell = dwgName;
        }
        /// <summary>
        /// Yields the same file name that the folder scans look for.
        /// </summary>
        public string FileName(string RootZakaz)
        {
            return RootZakaz +"\\" + id + "\\PROJ.PSLN";

        }
    }
    [Serializable]
    public class Proj
    {
        public string id;
        public string Name;
        public string PathRoot;
        public DateTime PublicTime;
        public List<ProjCell> cells;
        /// <summary>
        /// Counts subfolders at any depth under PathRoot that contain PROJ.PSLN, not PathRoot
        /// itself, and also resets cells to an empty list; Directory.GetDirectories throws when
        /// PathRoot does not exist.
        /// </summary>
        public int GetCountProjCells()
        {
            int res = 0;
            cells = new List<ProjCell>();
            string[] dirs = Directory.GetDirectories(PathRoot, "*", SearchOption.AllDirectories);
            foreach(var d in dirs)
            {
                if(Directory.Exists(d))
                {
                    if (File.Exists(d + "\\PROJ.PSLN"))
                        res++;
                }
            }

            return res;
        }
        public Proj(string Root)
        {
            PathRoot = Root;
        }
        public bool Load()
        {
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
        /// Reads the paths in h.Files, so HeaderProj.GetCountProjCells must have filled them. Each
        /// file is unzipped and parsed to trasses, and its non-null trasses go into one model of a
        /// new cell whose id is the file path.
        /// </summary>
        public void loadSolutions(HeaderProj h)
        {
            if (this.cells == null)
                this.cells = new List<ProjCell>();
            else
                this.cells.Clear();
            foreach (string f in h.Files)
            {
                if(File.Exists(f))
                {
                    // Any failure while reading or parsing skips the file silently; the cell is
                    // added only after every step succeeds, so no partial cell remains.
                    try
                    {
                        DateTime dt = File.GetLastWriteTime(f);
                        string MyContent = File.ReadAllText(f);
                        string xmlText = MyContent.from_ZIP();
                        Trasses trss = xmlText.XmlToTrasses();
                        // Flags "111" keep all three metadata values.
                        var cell = new ProjCell(f, @"c:\dwg.dwg", f, DateTime.Now, "comp", "Фирма", "111");
                        cell.Models = new List<BIM_Model>();
                        var model = new BIM_Model();
                        foreach (Trassa tr in trss)
                        {
                            if(tr!=null)
                            {
                                model.data.Add(tr);
                            }
                        }
                        cell.Models.Add(model);
                        this.cells.Add(cell);
                    }
                    catch
                    {

                    }
                }
            }
        }
    }
    /// <summary>
    /// Registry entry kept in main.PREG; the constructor assigns a new GUID, but
    /// DataContractSerializer does not run constructors, so loaded entries keep their stored id.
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
            this.name = _name;
            this.id = Guid.NewGuid().ToString();
            DateEdit = dt;
            Files = new List<string>();
        }
        /// <summary>
        /// Replaces Files with the full path of every PROJ.PSLN under PathRoot's subfolders and
        /// returns their count; a missing PathRoot returns 0 and leaves Files unchanged.
        /// </summary>
        public int GetCountProjCells(string PathRoot)
        {
            int res = 0;
            if (Directory.Exists(PathRoot))
            {
                if (Files == null)
                    Files = new List<string>();
                else
                    Files.Clear();
                string[] dirs = Directory.GetDirectories(PathRoot, "*", SearchOption.AllDirectories);
                foreach (var d in dirs)
                {
                    if (Directory.Exists(d))
                    {
                       if(File.Exists(d + "\\PROJ.PSLN"))
                        {
                            Files.Add(d + "\\PROJ.PSLN");
                            res++;
                        }
                            
                    }
                }
            }
            return res;
        }
        
    }

    public class ProjMng
    {
        public List<HeaderProj> Heders;
        public List<Proj> Projs;
        /// <summary>
        /// Adds h when no stored entry has its name; otherwise only DateEdit is copied, so the
        /// stored id and Files stay. The whole list is then written back.
        /// </summary>
        public bool UpdateListProj(string Path,HeaderProj h)
        {
            if(!Directory.Exists(Path))
            {
                Directory.CreateDirectory(Path);
            }
            string fn = Path + @"\main.PREG";
            var list = this.load(fn);
            HeaderProj lh = list.Find(x => x.name == h.name);
            if(lh==null)
            {
                list.Add(h);
            }
            else
            {
                lh.name = h.name;
                lh.DateEdit = h.DateEdit;
            }
            return save(fn, list);
        }
        /// <summary>
        /// FileMode.Create overwrites any old file; success means the file exists afterwards, and
        /// any exception gives false.
        /// </summary>
        public bool save(string fn,List<HeaderProj> list)
        {
            try
            {
                using(var stream = new FileStream(fn, FileMode.Create))
                {
                    var serializer = new DataContractSerializer(typeof(List<HeaderProj>));
                    serializer.WriteObject(stream, list);
                }
                return File.Exists(fn);
            }
            catch
            {
                return false;
            }
        }
        /// <summary>
        /// Returns the entry names in stored order.
        /// </summary>
        public List<string> ProjectListName(string fn)
        {
            List<string> res = new List<string>();
            var list = load(fn);
            if(list!=null)
            {
                foreach (var h in list)
                {
                    res.Add(h.name);
                }
            }
           
            return res;
        }
        /// <summary>
        /// OpenOrCreate makes an empty file when none exists; reading an empty or unreadable file
        /// throws and is caught, so a missing or damaged registry gives an empty list.
        /// </summary>
        public List<HeaderProj> load(string fn)
        {

            List<HeaderProj> res = null;
            try
            {
                using (var stream = new FileStream(fn, FileMode.OpenOrCreate))
                {
                    var serializer = new DataContractSerializer(typeof(List<HeaderProj>));
                    res = (List<HeaderProj>)serializer.ReadObject(stream);
                }
                return res;
            }
            catch
            {
                return new List<HeaderProj>();
            }
        }
        public ProjMng ()
        {
            this.init();
        }
        public Proj BuildingProjectFromCells()
        {

            return null;
        }
        /// <summary>
        /// Loads settings with argument "2" only when none are loaded, yet reloads the global
        /// database on every call; errors go to a message box, and the result tells whether
        /// settings exist afterwards.
        /// </summary>
        public bool init()
        {
            try
            {
                if (psm_Vars.psmSettings == null)
                {
                    psm_Vars.psmSettings = obmevel.psm_knl.psm_function_system.sys_Load_Settings("2");
                }
                psm_Vars.GlobalDB_ = obmevel.psm_knl.psm_function_system.sys_Load_DB(psm_Vars.psmSettings.GlobalFileNameDataBase);
            }
            catch (System.Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
            return psm_Vars.psmSettings != null;
        }
    }
}
