/*
 * Data classes for a user library of constructions, plus an attribute model for IFC properties.
 * psm_DataBase_contruction holds groups, each psm_SolGroupe names the network types it serves and
 * lists solutions, and each Psm_User_Contructor is a named list of Colodec_Izdelie items.
 * psm_db_Manager writes and reads this tree with XmlSerializer, which needs the public
 * parameterless constructors and public get/set properties. psm_ifc_DataModel stands apart as a
 * flat set of properties whose DisplayName, Description and Category attributes let a PropertyGrid
 * show them with Russian labels.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;

using obmevel.psm_knl;
namespace milania
{
    [System.SerializableAttribute()]
    public class psm_DataBase_contruction
    {
        public List<psm_SolGroupe> Groups { get; set; }
        /// <summary>
        /// Groups is always null when the constructor runs, so every new database, including one
        /// built by XmlSerializer, starts with an empty list instead of null.
        /// </summary>
        public psm_DataBase_contruction()
        {
            if (Groups == null) Groups = new List<psm_SolGroupe>();
        }
    }
    [Serializable]
    public class psm_SolGroupe 
    {
        /// <summary>
        /// Does an exact, case-sensitive match against the set. NetWorkName must be set first,
        /// which the parameterless constructor does not do.
        /// </summary>
        public bool isUsedForSolution(string typeComm)
        {
            return NetWorkName.Contains(typeComm);
        }
        public HashSet<string> NetWorkName { get; set; }
        public string GName { get; set; }
        /// <summary>
        /// Leaves NetWorkName, GName and solutions null, and deserialization fills only what the
        /// XML contains.
        /// </summary>
        public psm_SolGroupe() { }
        /// <summary>
        /// solutions is not created here either, so Add and Remove need it assigned first.
        /// </summary>
        public psm_SolGroupe(string Name,string NetType)
        {
            NetWorkName = new HashSet<string>();
            NetWorkName.Add(NetType);
            GName = Name;
        }
        public List<Psm_User_Contructor> solutions { get; set; }
        public void Add(Psm_User_Contructor sol)
        {
            solutions.Add(sol);
        }
        /// <summary>
        /// Add allows duplicates. Remove takes out the first entry equal to sol, which for this
        /// class without an Equals override means the same object.
        /// </summary>
        public void Remove(Psm_User_Contructor sol)
        {
            solutions.Remove(sol);
        }

    }
    [Serializable]
    public class Psm_User_Contructor
    {
        public List<psm_Kernel.Colodec_Izdelie> maters { get; set; }
        public string SName { get; set; }
        public Psm_User_Contructor() { }
        public Psm_User_Contructor(string Name, List<psm_Kernel.Colodec_Izdelie> _maters)
        {
            SName = Name;
            // Keeps the caller's list object itself, so later changes made through that list show
            // up in this solution.
            maters = _maters;
        }
    }
    /// <summary>
    /// Every property only stores and returns its backing field, with no parsing, unit or range
    /// check. All of them sit in the category Общие, the same text as CD_PRIM.
    /// </summary>
    class psm_ifc_DataModel
    {
        private const string CD_PRIM = "Общие";
        private const string CD_NW_NVK = "Водоснабжение и  канализация";
        private const string CD_NW_TPS = "Тепловые сети";
        private const string CD_NW_ELE = "Электрические сети и сети связи";
        private const string CD_NW_GAZ = "Газоснабжение";
        private string _MGE_NetworkType;
        private string _MGE_LocationType;
        private string _MGE_RoutingType;
        private string _MGE_HeightOverSea;
        private string _MGE_DistanceUnderground;
        private string _MGE_DistanceOverground;
        private string _MGE_RoutingMethod;
        private string _MGE_LayingType;
        private string _MGE_TrenchFixingType;
        private string _MGE_WaterFlowDaily;
        private string _MGE_WaterFlowAnnual;

        /// <summary>
        /// Holds the length in kilometres per its description, and is the only fractional number in
        /// the model.
        /// </summary>
        private double _MGE_WaterConduitLength;

        /// <summary>
        /// Holds the outer diameter in whole millimetres, so a value such as 108.5 cannot be kept.
        /// </summary>
        private int _Pset_PipeSegmentType_Common_OuterDiameter;
        private string _IfcMaterial;
        [DisplayName("Тип коммуникации")]
        [Description("Указывается тип сети (теплосеть, водосток и пр.) \n IFC: MGE_NetworkType.")]
        [CategoryAttribute("Общие")]
        public string MGE_NetworkType
        {
            get { return _MGE_NetworkType; }
            set { _MGE_NetworkType = value; }
        }
        [DisplayName("Протяженность, км.")]
        [Description("Протяженность трассы водоводов (коллекторов), км\n IFC: MGE_WaterConduitLength.")]
        [CategoryAttribute("Общие")]
        public double MGE_WaterConduitLength
        {
            get { return _MGE_WaterConduitLength; }
            set { _MGE_WaterConduitLength = value; }
        }
        [CategoryAttribute("Общие")]
        [DisplayName("Тип укладки")]
        [Description("Указывается тип укладки трассы (в канале, в лотке, открытый, в камере)\n IFC: MGE_RoutingMethod.")]
        public string MGE_LayingType
        {
            get { return _MGE_LayingType; }
            set { _MGE_LayingType = value; }
        }
        /// <summary>
        /// Flow values are kept as text, annual in million cubic metres and daily in thousand cubic
        /// metres per the descriptions, so any arithmetic needs parsing by the caller.
        /// </summary>
        [DisplayName("Производительность годовая")]
        [Description("Производительность – расход воды (сточных вод) годовая, млн.м3 (По СП 31.13330.2012 и СП 32.13330.2018)\n IFC: MGE_WaterFlowAnnual.")]
        [CategoryAttribute("Общие")]
        public string MGE_WaterFlowAnnual
        {
            get { return _MGE_WaterFlowAnnual; }
            set { _MGE_WaterFlowAnnual = value; }
        }
        [DisplayName("Производительность суточная")]
        [Description("Производительность – расход воды (сточных вод) суточная, тыс.м3 (По СП 31.13330.2012 и СП 32.13330.2018)\n IFC: MGE_WaterFlowDaily.")]
        [CategoryAttribute("Общие")]
        public string MGE_WaterFlowDaily
        {
            get { return _MGE_WaterFlowDaily; }
            set { _MGE_WaterFlowDaily = value; }
        }
        /// <summary>
        /// The description limits this to trench laying, but the setter accepts a value whatever
        /// MGE_RoutingMethod holds.
        /// </summary>
        [DisplayName("Тип крепления")]
        [Description("Тип крепления траншеи. Указывается только для способа прокалдки ТРАНШЕЯ)\n IFC: MGE_TrenchFixingType.")]
        [CategoryAttribute("Общие")]
        public string MGE_TrenchFixingType
        {
            get { return _MGE_TrenchFixingType; }
            set { _MGE_TrenchFixingType = value; }
        }
        [DisplayName("Способ прокладки")]
        [Description("Указывается способ прокладки трассы (открытый, траншейный, микротоннель, щит, ГНБ, продавливанием и пр.) \n IFC: MGE_RoutingMethod.")]
        [CategoryAttribute("Общие")]
        public string MGE_RoutingMethod
        {
            get { return _MGE_RoutingMethod; }
            set { _MGE_RoutingMethod = value; }
        }
        /// <summary>
        /// Overground height applies to above-ground routes, and the next property applies to
        /// underground ones as the distance from the surface to the top of the route. Both are
        /// text, and neither setter checks the routing type.
        /// </summary>
        [DisplayName("Высота неазем., м")]
        [Description("Высота надземного расположения трассы (Указывается при надземной прокладке) \n IFC: MGE_DistanceOverground.")]
        [CategoryAttribute("Общие")]
        public string MGE_DistanceOverground
        {
            get { return _MGE_DistanceOverground; }
            set { _MGE_DistanceOverground = value; }
        }
        [DisplayName("Высота, м")]
        [Description("Указывается при подземной прокладке трассы – расстояние от поверхности земли до верхнего края трассы \n IFC: MGE_DistanceUnderground.")]
        [CategoryAttribute("Общие")]
        public string MGE_DistanceUnderground
        {
            get { return _MGE_DistanceUnderground; }
            set { _MGE_DistanceUnderground = value; }
        }
        [DisplayName("Высота, м")]
        [Description("Высота (отметка) от системы отсчёта нормальных высот, в метрах) \n IFC: MGE_HeightOverSea. ")]
        [CategoryAttribute("Общие")]

        public string MGE_HeightOverSea
        {
            get { return _MGE_HeightOverSea; }
            set { _MGE_HeightOverSea = value; }
        }
        [DisplayName("Тип прокладки")]
        [Description("Указывается наземная, надземная или подземная прокладка трассы. Тип прокладки участка трассы канале, в полупроходном канале и пр.) \n IFC: MGE_RoutingType.")]
        [CategoryAttribute("Общие")]
        public string MGE_RoutingType
        {
            get { return _MGE_RoutingType; }
            set { _MGE_RoutingType = value; }
        }
        [DisplayName("Тип расположения")]
        [Description("Тип расположения участка трассы \n IFC: MGE_LocationType.")]
        [CategoryAttribute("Общие")]
        public string MGE_LocationType
        {
            get { return _MGE_LocationType; }
            set { _MGE_LocationType = value; }
        }
        [DisplayName("Материал")]
        [Description("Материала из которого изготовлена труба\n IFC: IfcMaterial.")]
        [CategoryAttribute("Общие")]
        public string IfcMaterial
        {
            get { return _IfcMaterial; }
            set { _IfcMaterial = value; }
        }
        [DisplayName("Диаметр, мм")]
        [Description("Диаметр трубы наружный , мм\n IFC: Pset_PipeSegmentType_Common_OuterDiameter.")]
        [CategoryAttribute("Общие")]
        public int Pset_PipeSegmentType_Common_OuterDiameter
        {
            get { return _Pset_PipeSegmentType_Common_OuterDiameter; }
            set { _Pset_PipeSegmentType_Common_OuterDiameter = value; }
        }


    }
}
