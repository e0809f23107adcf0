using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Pipe = Autodesk.Civil.DatabaseServices.Pipe;
using Structure = Autodesk.Civil.DatabaseServices.Structure;
using Surface = Autodesk.Civil.DatabaseServices.Surface;

namespace renrolia
{
    partial class acad_commands
    {
        /// <summary>
        /// Итоги типов колодцев по участкам (Add_UCH).
        /// </summary>
        public List<UCH_SUMM> us = new List<UCH_SUMM>();
        // Фрагменты МТекста, их собирает acadnet_primitive_GetMtextLines для get_Mtext
        public List<string> GetMLinesUP = new List<string>();
        public List<string> GetMLinesNorm = new List<string>();
        public psm_Kernel.piket OldLoc;

        const string VDS_COL = "_psm_vds_col";
        // Высоты колец горловины, мм, в порядке граф таблицы К-7-1 ... К-7-10
        static readonly int[] K7 = { 100, 150, 200, 300, 500, 700, 1000 };

        /// <summary>
        /// Создает список колодцев (структур) сети в пространстве модели чертежа.
        /// </summary>
        public List<Structure> get_colodecs()
        {
            List<Structure> cols = new List<Structure>();
            var db = HostApplicationServices.WorkingDatabase;
            using (Transaction tr = db.TransactionManager.StartTransaction())
            {
                BlockTableRecord btr = (BlockTableRecord)tr.GetObject(SymbolUtilityServices.GetBlockModelSpaceId(db), OpenMode.ForRead);
                foreach (ObjectId objId in btr)
                {
                    Structure col = tr.GetObject(objId, OpenMode.ForRead) as Structure;
                    if (col != null) cols.Add(col);
                }
                tr.Commit();
            }
            return cols;
        }

        /// <summary>
        /// Приводит имя вида "К - 5" к виду "К-005": пробелы у разделителя убираются, номер после
        /// разделителя дополняется нулями до трех цифр, как в именах файлов и блоков колодцев.
        /// </summary>
        public static string NormTxt(string s, char sep)
        {
            string[] parts = s.Split(sep);
            for (int i = 0; i < parts.Length; i++)
            {
                parts[i] = parts[i].Trim();
                int digits = parts[i].TakeWhile(char.IsDigit).Count();
                if (i > 0 && (digits == 1 || digits == 2)) parts[i] = new string('0', 3 - digits) + parts[i];
            }
            return string.Join(sep.ToString(), parts);
        }

        /// <summary>
        /// Читает сущности пространства модели файла dwg без вывода на экран, с отбором
        /// acadnet_select: SpecSloy - слой окружностей, TypeObj - тип, блоки - любого имени.
        /// </summary>
        public void read_db(string dwgFile, string SpecSloy, string TypeObj, ref List<Entity> ents)
        {
            Database db = OpenDB(dwgFile);
            if (db != null) acadnet_select(db, SpecSloy, TypeObj, "", ref ents);
        }

        /// <summary>
        /// Без отбора по типу берется копия сущности, свободная от чертежа.
        /// </summary>
        public void _load_ents(Entity ent, ref List<Entity> ents)
        {
            ents.Add((Entity)ent.Clone());
        }

        /// <summary>
        /// Отметка поверхности в точке x, y; вне поверхности 0.
        /// </summary>
        public void getH_formSurface(out double h, Surface surf, double x, double y)
        {
            h = 0;
            try { h = surf.FindElevationAtXY(x, y); }
            catch { }
        }

        /// <summary>
        /// Вхождение блока id в точке pos с масштабом sc, в чертеж не добавляется.
        /// </summary>
        public static BlockReference acadnet_Create_BlockReference(ObjectId id, Point3d pos, double sc)
        {
            try
            {
                BlockReference blref = new BlockReference(pos, id);
                if (sc > 0 && sc != 1) blref.ScaleFactors = new Scale3d(sc, sc, sc);
                return blref;
            }
            catch { return null; }
        }

        /// <summary>
        /// Поворот на rad радиан вокруг basePnt.
        /// </summary>
        public void acadnet_Primitive_Rotate(ref Entity ent, double rad, Point3d basePnt)
        {
            ent.TransformBy(Matrix3d.Rotation(rad, Vector3d.ZAxis, basePnt));
        }

        public void acadnet_Primitive_Rotate_blk(ref BlockReference bl, double rad, Point3d basePnt)
        {
            bl.TransformBy(Matrix3d.Rotation(rad, Vector3d.ZAxis, basePnt));
        }

        /// <summary>
        /// Создает слой, если его нет, и возвращает его имя для Entity.Layer.
        /// </summary>
        public string acadnet_Add_laeyer(string name)
        {
            acad_Func.acadnet_add_Layer(name);
            return name.Replace(",", "_");
        }

        /// <summary>
        /// Характерные точки колодца в плане: дальний от центра конец t1, центр, дальний конец t2.
        /// </summary>
        public Point2d[] Get3HarPnt(Structure col, Pipe t1, Pipe t2)
        {
            Point2d c = Pnt3dToPnt2d(col.Position);
            Func<Pipe, Point2d> far = t =>
            {
                Point2d s = Pnt3dToPnt2d(t.StartPoint), e = Pnt3dToPnt2d(t.EndPoint);
                return s.GetDistanceTo(c) > e.GetDistanceTo(c) ? s : e;
            };
            return new Point2d[] { far(t1), c, far(t2) };
        }

        public static bool isEqalPnt2d(Point3d p1, Point3d p2, double dop)
        {
            return Pnt3dToPnt2d(p1).GetDistanceTo(Pnt3dToPnt2d(p2)) <= dop;
        }

        /// <summary>
        /// Трубы соединены, если их концы совпадают в плане; p3 - точка стыка.
        /// </summary>
        public bool IsConnect(Pipe p1, Pipe p2, ref Point3d p3)
        {
            foreach (Point3d a in new[] { p1.StartPoint, p1.EndPoint })
                foreach (Point3d b in new[] { p2.StartPoint, p2.EndPoint })
                    if (isEqalPnt2d(a, b, .01)) { p3 = a; return true; }
            return false;
        }

        /// <summary>
        /// Колодец на две трубы индивидуальный, если трубы сходятся не по прямой и не под прямым
        /// углом (допуск 5 градусов). kol_ind - угол между трубами, градусы; ret1 - прямой проход.
        /// </summary>
        public bool ColsIndivid(Pipe pip1, Pipe pip2, Structure stru, ref bool ret1, ref int kol_ind, ref string angText)
        {
            Point2d[] p = Get3HarPnt(stru, pip1, pip2);
            double ang = Math.Abs(MyAng(p[1], p[0]) - MyAng(p[1], p[2])) * 180 / Math.PI;
            if (ang > 180) ang = 360 - ang;
            kol_ind = (int)Math.Round(ang);
            angText = kol_ind.ToString();
            ret1 = Math.Abs(180 - ang) <= 5;
            return !ret1 && Math.Abs(90 - ang) > 5;
        }

        /// <summary>
        /// Колодец водостока на стыке труб (конец p1 - начало p2) нужен на повороте от 2 градусов,
        /// как отвод в PSM_CIVIL_VODA_OTVOD, и при смене диаметра. Ставится окружностью D=1 на слое
        /// _psm_vds_col, если там ее еще нет; true - колодец поставлен.
        /// </summary>
        public bool COMM_CIVIL_VDS_COL(Pipe p1, Pipe p2)
        {
            Point3d pj = p1.EndPoint;
            psm_Kernel.piket pk = new psm_Kernel.piket(pj.X, pj.Y);
            double ang = 180 * PSM_COMM_GET_ANGEL(MakeLine(new psm_Kernel.piket(p1.StartPoint.X, p1.StartPoint.Y), pk),
                MakeLine(pk, new psm_Kernel.piket(p2.EndPoint.X, p2.EndPoint.Y))) / Math.PI;
            if (ang < 2 && p1.InnerDiameterOrWidth == p2.InnerDiameterOrWidth) return false;
            foreach (Entity e in psm_select("CIRCLE", VDS_COL))
                if (isEqalPnt2d(((Circle)e).Center, pj, .01)) return false;
            Circle c = new Circle();
            c.Center = new Point3d(pj.X, pj.Y, 0);
            c.Radius = 0.5;
            c.Layer = acadnet_Add_laeyer(VDS_COL);
            acad_Func.add_Ent(c);
            return true;
        }

        /// <summary>
        /// Схема сети: отрезки по осям труб с их слоями и центр габарита схемы.
        /// </summary>
        public DataDraw GET_PIPES()
        {
            List<Pipe> pipes = get_pipes(false);
            if (pipes.Count == 0) return null;
            DataDraw data = new DataDraw();
            data.list = pipes.ConvertAll(p => new MYLINE(new Line(p.StartPoint, p.EndPoint), p.Layer));
            List<Point3d> pnts = pipes.SelectMany(p => new[] { p.StartPoint, p.EndPoint }).ToList();
            data.cnt = new Point3d((pnts.Min(p => p.X) + pnts.Max(p => p.X)) / 2, (pnts.Min(p => p.Y) + pnts.Max(p => p.Y)) / 2, 0);
            return data;
        }

        /// <summary>
        /// Кольца горловины из подбора G_podborka ("1000x1,200x1,") по графам таблицы К-7-1 ...
        /// К-7-10: количество или "-", каждая графа с табуляцией.
        /// </summary>
        public string STD_GORLOVINA(string gorl)
        {
            int[] cnt = new int[K7.Length];
            foreach (string key in gorl.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                string[] kol = key.Split('x');
                cnt[Array.IndexOf(K7, int.Parse(kol[0]))] += int.Parse(kol[1]);
            }
            return string.Concat(cnt.Select(k => (k == 0 ? "-" : k.ToString()) + '\t'));
        }

        /// <summary>
        /// Кольца двух горловин (крышка и решетка) вместе, в графах STD_GORLOVINA.
        /// </summary>
        public string GorlUnion(string g1, string g2)
        {
            return string.Concat(GorlSumm(g1, g2).Select(k => (k == 0 ? "-" : k.ToString()) + '\t'));
        }

        /// <summary>
        /// Кольца двух горловин вместе марками для файла позиций: "К-7-10x1+К-7-2x2" и табуляция.
        /// </summary>
        public string GorlUnion_Str(string g1, string g2)
        {
            int[] cnt = GorlSumm(g1, g2);
            List<string> marks = new List<string>();
            for (int i = K7.Length - 1; i >= 0; i--)
                if (cnt[i] > 0) marks.Add("К-7-" + (K7[i] / 100.0).ToString(CultureInfo.InvariantCulture).Replace(".", ",") + "x" + cnt[i]);
            return (marks.Count == 0 ? "-" : string.Join("+", marks)) + '\t';
        }

        static int[] GorlSumm(string g1, string g2)
        {
            Func<string, int[]> cols = g => g.Split('\t').Take(K7.Length).Select(v => v == "-" ? 0 : int.Parse(v)).ToArray();
            int[] a = cols(g1), b = cols(g2);
            return a.Select((k, i) => k + b[i]).ToArray();
        }

        /// <summary>
        /// Сколько колодцев каждого типа на участке (сети) Name; типы -15 считаются с -20.
        /// </summary>
        public class UCH_SUMM
        {
            public string Name;
            public int indv, kl20, vg20, vd08;
            public UCH_SUMM(string name) { Name = name; }
            public void AddSumm(string typeCol)
            {
                if (typeCol == TYPE_INDIV) indv++;
                if (typeCol == TYPE_KL_20 || typeCol == TYPE_KL_15) kl20++;
                if (typeCol == TYPE_VG_20 || typeCol == TYPE_VG_15) vg20++;
                if (typeCol == TYPE_VD_08) vd08++;
            }
        }

        /// <summary>
        /// Угол поворота блока колодца (PSM_CIVIL_COL_3D заводит их список, не заполняя).
        /// </summary>
        public class Rotation_col { }

        /// <summary>
        /// Скважина: отметка устья, блок, номер (acadnet_get_info).
        /// </summary>
        public class MY_SKV
        {
            public string otm;
            public BlockReference blk;
            public double mun;
            public MY_SKV(string otm, BlockReference blk, double mun) { this.otm = otm; this.blk = blk; this.mun = mun; }
        }

        public class MYLINE
        {
            public Line ln;
            public string sloy;
            public MYLINE(Line ln, string sloy) { this.ln = ln; this.sloy = sloy; }
        }

        public class DataDraw
        {
            public List<MYLINE> list;
            public Point3d cnt;
        }
    }

    /// <summary>
    /// Папки библиотек DWG и выходных файлов команд: appSettings конфигурации приложения
    /// (ключи renrolia.*), по умолчанию прежние папки.
    /// </summary>
    static class psm_folders
    {
        static string get(string key, string def) { return System.Configuration.ConfigurationManager.AppSettings["renrolia." + key] ?? def; }
        public static string REVIT { get { return get("REVIT", "I:\\Объект-01\\_PROJECT_CIVIL\\Автоматизация REVIT"); } }
        public static string BODY_3D { get { return get("BODY_3D", "I:\\Объект-Пример\\_PROJECT_CIVIL\\_Канализация\\КОЛОДЦЫ ОТ BIM ПРОЕКТ\\DWG\\3D_ВИДЫ\\BODY_3D"); } }
        public static string KAMERY { get { return get("KAMERY", "O:\\Петрова\\21-08-18\\DWG_3D\\01\\Камеры"); } }
        public static string SHEETS { get { return get("SHEETS", "O:\\Иванов\\12_ДЕКАБРЬ\\2018_12_13"); } }
        public static string WORK { get { return get("WORK", "C:\\WORK"); } }
    }
}
