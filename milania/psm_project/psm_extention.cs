/*
 * Holds data types for map ranges, surfaces and a BIM model with its material specification.
 * BIM_Model collects routes in data, Add_Materials sums pipe lengths per material and diameter
 * into specif, and Add_Local_Material records where a material is used in local. Both number new
 * entries from a counter the caller passes by ref, and InfoMaterials then looks those numbers up
 * by name or by drawing position.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using System.Runtime.Serialization.Json;
using obmevel.psm_knl;
namespace psm_project
{
    public class psm_Range
    {
        public Point min;
        public Point max;
        public psm_Range(Point _min, Point _max)
        {
            min = _min;
            max = _max;
        }
        /// <summary>
        /// Fields are joined by a bar as min X, min Y, max X, max Y: min (1,2) and max (3,4) give
        /// 1|2|3|4.
        /// </summary>
        public override string ToString()
        {
            return min.X + "|" + min.Y + "|" + max.X + "|"  + max.Y;
        }
    }
    public class Map_Data
    {
        public string ID;
        public string SystemCoord;
        public PointF NetRange;
        public Map_Data()
        {
            // Each instance gets a new GUID string as its ID.
            ID = Guid.NewGuid().ToString();
        }
        public override string ToString()
        {
            // The range part uses PointF's own text form, so the result is the ID, a bar and
            // {X=..., Y=...}.
            return ID + '|' + NetRange.ToString();
        }
        public void save(string fn)
        {
            string src = this.ToString();

        }

        public void Find_Region_From_Server(string fn)
        {
        }
    }
    [Serializable]
    public class anc_Surface
    {
        public string name;

        public string color;

        public string type;

        public string pokr;

        public List<psm_Kernel.piket> data;
        /// <summary>
        /// Keeps the given list itself, so later changes to that list show through data.
        /// </summary>
        public anc_Surface(List<psm_Kernel.piket> trg)
        {
            data = trg;
        }
    }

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
            data = new List<Object>();
        }
        /// <summary>
        /// data receives the routes directly; Add_Materials later picks out the Trassa items.
        /// </summary>
        public BIM_Model(List<psm_Kernel.Trassa> trss)
        {
            specif = new List<InfoMaterials>();
            local = new List<InfoMaterials>();
            data = new List<Object>();
            data.AddRange(trss);
        }
        /// <summary>
        /// A new material name gets the caller's current LocPos as its number and the counter
        /// advances; a known name adds a location under its existing number and leaves the counter
        /// alone. With LocPos 5, a first A gets 5 and moves LocPos to 6, and a second A is recorded
        /// as 5. Names match exactly, case included.
        /// </summary>
        public void Add_Local_Material(string mater,ref int LocPos,double x1,string trsName)
        {
            InfoMaterials findlocal = local.Find(x => x.name == mater);
            if(findlocal == null)
            {
                LocationsPos locPos = new LocationsPos(x1, trsName, LocPos);
                findlocal = new InfoMaterials(mater, LocPos);                
                findlocal.Locations.Add(locPos);
                local.Add(findlocal);
                LocPos++;
            }
            else
            {
                LocationsPos locPos = new LocationsPos(x1, trsName, findlocal.NumPos);
                findlocal.Locations.Add(locPos);
            }
        }
        /// <summary>
        /// Only category 1, pipes and communications, is handled; any other code leaves specif
        /// unchanged. Each pipe's key is its material, a tab and its diameter text; keys match
        /// after trimming and ignoring case, and lengths from LEN_T1_T2 are summed per key.
        /// </summary>
        public void Add_Materials(int CodeCategiria, ref int pos)
        {
            if (data == null) return;
            
            if (CodeCategiria == 1)
            {
                /* ТРУБОПРОВОД И КОМУНИКАЦИИ*/
                 
                foreach( object e in data)
                {
                    if(e is psm_Kernel.Trassa)
                    {
                        psm_Kernel.Trassa trs = e as psm_Kernel.Trassa;
                        foreach(psm_Kernel.Communic c in trs.Trubs)
                        {
                            string MSpecif = c.Mater + '\t' + c.ShowDiam(false);
                            InfoMaterials inf = specif.Find(x => x.name.ToUpper().Trim() == MSpecif.ToUpper().Trim());
                            double havecount = trs.LEN_T1_T2(c, c);
                            if(inf == null)
                            {
                                inf = new InfoMaterials(MSpecif,pos);
                                // Numbers are handed out in first-seen order, before the sort
                                // below.
                                pos++;
                                inf.Count = havecount;
                                specif.Add(inf);
                            }
                            else
                            {
                                inf.Count += havecount;
                            }
                        }
                    }
                }
                // The list is replaced by a new one in name order, but NumPos keeps its first-seen
                // number, so list order and numbers can differ: B seen first as 1 and A as 2 end
                // up as A(2), B(1).
                specif = specif.OrderBy(InfoMaterials => InfoMaterials.name).ToList();

            }
        }
        

    }
    public class LocationsPos
    {
        /// <summary>
        /// Координата Х1 - сквозная
        /// </summary>
        public double x1;
        /// <summary>
        /// Назначение трассы
        /// </summary>
        public string trsName;
        /// <summary>
        /// Позиция в спецификации
        /// </summary>
        public int NumPos;
        public LocationsPos(double _x1,string _trsName, int locPos)
        {
            x1 = _x1;
            trsName = _trsName;
            NumPos = locPos;
        }
    };
    public class infoUnit
    {
        /// <summary>
        /// Наименование/Адрес
        /// </summary>
        public string Name;
        public double Count;
        public infoUnit(string n,double cnt)
        {
            Name = n;
            Count = cnt;
        }
    };
    public class InfoMaterials
    {
        /// <summary>
        /// Используется в случае внутреннего использования материала на проекте.
        /// Содержит координаты мест.
        /// </summary>
        public List<LocationsPos> Locations;

        /// <summary>
        /// Номер позиции в спецификации.
        /// </summary>
        public int NumPos;
        /// <summary>
        /// Имя материала
        /// </summary>
        public string name;
        /// <summary>
        /// Количество единиц измерения материала
        /// </summary>
        public double Count;
        /// <summary>
        /// Единица измерения
        /// </summary>
        public string EdIzm;
        
        public InfoMaterials(string mater,int pos)
        {
            name = mater;
            NumPos = pos;
            Locations = new List<LocationsPos>();
        }
        /// <summary>
        /// Определение позиции в спецификации по наименованию.
        /// </summary>
        /// <param name="ims">Спецификация</param>
        /// <param name="Name">Наименование материала</param>
        /// <returns>Номер позиции в спецификации</returns>
        public static int GetPosByName(List<InfoMaterials> ims,string Name)
        {
            // Exact name match; the first match wins and -1 means not found.
            InfoMaterials find_local = ims.Find(x => x.name == Name);
            if (find_local == null)
                return -1;
            else
                return find_local.NumPos;
        }
        /// <summary>
        /// Используется для определения позиции материала
        /// в спецификации по его местоположению на чертеже.
        /// </summary>
        /// <param name="ims">Спецификация.</param>
        /// <param name="NameMater">Наименование материала</param>
        /// <param name="_x1">Позиция на чертеже по горизонтали</param>
        /// <param name="_trsName">Назначение трассы</param>
        /// <returns></returns>
        public static int Get_Position_Profil_Specif_Mater(List<InfoMaterials> ims, string NameMater,double _x1, string _trsName)
        {
            InfoMaterials find_local = ims.Find(x => x.name == NameMater);
            int pos = (find_local == null) ? -1 : find_local.NumPos ;
            if(pos != -1)
            {
                // The location must match x1 exactly as a double as well as the route name;
                // otherwise -1 comes back even when the material exists.
                LocationsPos locPos = find_local.Locations.Find(x => x.x1 == _x1 && x.trsName == _trsName);
                find_local.Report();
                if (locPos != null)
                    return locPos.NumPos;
            }
            return -1;
        }
        /// <summary>
        /// Формирует текст отчёта по местам использования материала
        /// </summary>
        public void Report()
        {
            // Each location adds a line of the form NumPos) mat = name. trsName x1= x1, followed
            // by two newlines.
            string buff = "";
            foreach (LocationsPos p in Locations)
            {
                buff += p.NumPos + ") mat = " + name + ". " + p.trsName + " x1= " +
                    p.x1 + '\n'+'\n';
                
            }
            
        }
    }
}
