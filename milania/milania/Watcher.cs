/*
 * Holds slope rules and the calculation that places a pipe's start and end heights, plus a simple
 * file-change logger. Rules are parsed from "key:value" text into PraviloUklonov and grouped with
 * numeric parameters in PravilaData. The static ManagerPravil keeps them in pravila, which load
 * sets and which Add and save read. anc_analize_samotek takes a psm.Communic and a start height
 * and picks a slope by mode or rule. It then lowers the end to meet a control depth at the
 * armature and lowers the whole line in fixed steps until it stops overlapping every crossing's
 * height band.
 */
using obmevel.psm_knl;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Security.Permissions;
using System.Text;
using psm = obmevel.psm_knl.psm_Kernel;

namespace milania
{
    public class psm_Watcher
    {
        public List<string> log;
        [PermissionSet(SecurityAction.Demand, Name = "FullTrust")]
        public void Run(string Path,string filter)
        {
            // Each call to Run starts a new log list, so entries from an earlier run are no longer
            // in this instance's list.
            log = new List<string>();
            // Create a new FileSystemWatcher and set its properties.
            FileSystemWatcher watcher = new FileSystemWatcher();
            watcher.Path = Path;
    
            /* Watch for changes in LastAccess and LastWrite times, and
               the renaming of files or directories. */
            watcher.NotifyFilter = NotifyFilters.LastAccess | NotifyFilters.LastWrite | NotifyFilters.FileName | NotifyFilters.DirectoryName;
  


            // The filter is a file-name wildcard pattern that limits which files raise events.
            watcher.Filter = filter;

            // Add event handlers.
            watcher.Changed += new FileSystemEventHandler(OnChanged);
            watcher.Created += new FileSystemEventHandler(OnChanged);
            watcher.Deleted += new FileSystemEventHandler(OnChanged);
            watcher.Renamed += new RenamedEventHandler(OnRenamed);

            // Begin watching.
            watcher.EnableRaisingEvents = true;

   
        }

        // Define the event handlers.
        private void OnChanged(object source, FileSystemEventArgs e)
        {
            // Only Changed events are logged, each as the local time, " : " and the full path.
            // Created and Deleted events reach this handler too but add nothing.
            if(e.ChangeType == WatcherChangeTypes.Changed)
            log.Add(DateTime.Now.ToString() + " : " + e.FullPath);
        }

        private void OnRenamed(object source, RenamedEventArgs e)
        {
        }
    }

    /// <summary>
    /// Pairs two psm points with an integer vector value; the X1, X2, Y1 and Y2 accessors read the
    /// points' x and y fields.
    /// </summary>
    public class anc_Line
    {
        public psm.Point3d pnt1, pnt2;
        public int vector;
        public anc_Line(psm.Point3d _p1, psm.Point3d _p2, int v)
        {
            this.pnt1 = _p1;
            this.pnt2 = _p2;
            this.vector = v;
        }

        public double X1()
        {
            return this.pnt1.x;
        }
        public double X2()
        {
            return this.pnt2.x;
        }
        public double Y1()
        {
            return this.pnt1.y;
        }
        public double Y2()
        {
            return this.pnt2.y;
        }
    }
 
    /// <summary>
    /// Serializable pair of the rule list and the numeric parameter list; ManagerPravil.load always
    /// builds Params with exactly four values.
    /// </summary>
    [Serializable]
    public class PravilaData
    {
        public List<PraviloUklonov> ListPr;
        public List<double> Params;


        public PravilaData( List<PraviloUklonov> list, List<double> par)
        {
            this.Params = par;
            this.ListPr = list;
        }
    }

    [Serializable]
    public class PraviloUklonov
    {
        public string name;
        public Dictionary<int, double> data;
        /// <summary>
        /// Looks up dia in data. On a miss, or when data is null (through the catch), it returns
        /// false and leaves uklon as the caller set it, so Execute keeps its computed slope.
        /// </summary>
        public bool SelectUklon(int dia, ref double uklon)
        {
            try
            {
                double v;
                if (!data.TryGetValue(dia, out v))
                    return false;
                uklon = v;
                return true;
            }catch
            {
                return false;
            }
        }
        public override string ToString()
        {
            return name;
        }
        /// <summary>
        /// Splits str into lines and each line at ':' into an integer key and a double value; "200:
        /// 0,005" stores 200 → 0.005. Trim also removes a trailing '\r' from Windows line ends. A
        /// null str throws before data is created, so data stays null.
        /// </summary>
        public PraviloUklonov(string _name, string str)
        {
            this.name = _name;
            try
            {
                string[] strArray = str.Split('\n');
                data = new Dictionary<int, double>();
                foreach (string s in strArray)
                {
                    try
                    {
                    string[] strArrayd = s.Split(':');
                    int dd = 0;
                    double dtoEnter = 0;
                    string NumberSeparator = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                    // Both ',' and '.' become the current culture's decimal separator before
                    // parsing with that culture, so "0,005" and "0.005" give the same value. If
                    // the key fails to parse, && skips the value. A key with no ':' throws on
                    // strArrayd[1], and the inner catch drops only that line.
                    bool ok = int.TryParse(strArrayd[0].Trim(), out dd) && double.TryParse(strArrayd[1].Trim().Replace(",", NumberSeparator).Replace(".", NumberSeparator), out dtoEnter);

                    // A repeated key keeps its first value; later lines with the same key are
                    // ignored.
                    if(!this.data.ContainsKey(dd))
                            if(ok)
                                this.data.Add(dd, dtoEnter);
                    }catch
                    {
                        
                    }
                }
            }
            catch
            {

            }
        }

        /// <summary>
        /// Stores the given dictionary directly; load builds rules this way from file data.
        /// </summary>
        public PraviloUklonov(string _name, Dictionary<int, double> dict)
        {
            this.name = _name;
            this.data = dict;
        }
    }

    public static class ManagerPravil
    {
        public static PravilaData pravila;

        public static bool Add(string name, string data)
        {
            // Names are compared after ToUpper and Trim, so " rule" and "RULE" clash. A clash
            // shows a message box and leaves the list unchanged.
            PraviloUklonov p = pravila.ListPr.Find(x => x.name.ToUpper().Trim() == name.ToUpper().Trim());
            if(p == null)
            {
                pravila.ListPr.Add(new PraviloUklonov(name, data));
                return true;
            }
            System.Windows.Forms.MessageBox.Show("Правило с таким именем уже есть!");
            return false;
        }

        /// <summary>
        /// Writes, in order: every Params double with no count before them, a 16-bit rule count,
        /// and for each rule a 16-bit name length, the name bytes in Encoding.Default, a 16-bit
        /// entry count, and for each entry a 16-bit key and a double. load reads this layout and
        /// expects exactly four leading doubles.
        /// </summary>
        public static bool save(string fn)
        {
            try
            {
                using (BinaryWriter wrt = new BinaryWriter(File.Open(fn, FileMode.OpenOrCreate)))
                {
                    foreach (double d in pravila.Params)
                    {
                        wrt.Write(d);
                    }
                    wrt.Write((short)pravila.ListPr.Count);
                    foreach (PraviloUklonov p in pravila.ListPr)
                    {
                        wrt.Write((short)(p.name.Length));
                        byte[] _name = System.Text.Encoding.Default.GetBytes(p.name);
                        wrt.Write(_name, 0, _name.Length);
                        wrt.Write((short)p.data.Count);
                        foreach(KeyValuePair<int,double> kvp in p.data)
                        {
                            // Keys are cast to 16 bits, so a key outside the short range is stored
                            // as a different number.
                            wrt.Write((short)kvp.Key);
                            wrt.Write(kvp.Value);
                        }
                    }
                }
                // Returns whether the file exists after writing; any exception, including a null
                // pravila, gives false.
                return File.Exists(fn);
            }
            catch
            {
                return false;
            }
        }
        public static void load(string fn)
        {
            try
            {
                // OpenOrCreate creates a missing file empty. The first ReadDouble then reaches end
                // of stream and the catch sets the defaults, so a missing file loads as defaults
                // with no rules.
                using (BinaryReader rdr = new BinaryReader(File.Open(fn, FileMode.OpenOrCreate)))
                {
                    List<double> doubles = new List<double>();
                    for(int i = 0; i < 4; i++)
                    {
                        doubles.Add(rdr.ReadDouble());
                    }
                    List<PraviloUklonov> pr = new List<PraviloUklonov>();
                    short n1 = rdr.ReadInt16();
                    for(int i = 0; i < n1; i++)
                    {
                        short aa = rdr.ReadInt16();
                        byte[] _fn = rdr.ReadBytes(aa);
                        string fn_ = System.Text.Encoding.Default.GetString(_fn);

                        short bb = rdr.ReadInt16();
                        Dictionary<int, double> doubles1 = new Dictionary<int, double>();
                        for(int y = 0; y < bb;y++)
                        {
                            
                            // A key repeated in the file makes Dictionary.Add throw, which drops
                            // everything read so far and falls back to the defaults.
                            doubles1.Add((int)rdr.ReadInt16(), rdr.ReadDouble());
                        }
                        pr.Add(new PraviloUklonov(fn_, doubles1));
                        
                    }

                    pravila = new PravilaData(pr, doubles);
                }
            }
            catch
            {
                // Any read failure leaves these four parameters and an empty rule list.
                double[] dz = { 1.0, 2.5, 2.0, 500 };
                pravila = new PravilaData(new List<PraviloUklonov>(), dz.ToList()); 
            }
        }
        
    }



    /// <summary>
    /// Computes heights for the pipe trb, starting from optimaH. k1, k2, k3 and DBig come from
    /// par[0..3] in that order, so par needs at least four values. Execute and ExecuteInvert may
    /// change optimaH, and later calls start from the changed value.
    /// </summary>
    public class anc_analize_samotek
    {
        public psm.Communic trb;
        public double optimaH;
        public double MaxdH;
        public double SetUklon;
        public double k1, k2, k3, DBig;

        public anc_analize_samotek(psm.Communic Trb, double StartH, double[] par)
        {
            this.optimaH = StartH;
            this.trb = Trb;
            this.k1 = par[0];
            this.k2 = par[1];
            this.k3 = par[2];
            this.DBig = par[3];
        }
         
        public bool isMaxD()
        {
            return this.trb.GetProjectDia(false) >= this.DBig;
        }
        /// <summary>
        /// k1 divided by trb.innerDia; for example k1 = 1.0 and innerDia = 200 give 0.005.
        /// </summary>
        public double minUkl()
        {
            return this.k1 / this.trb.innerDia;
        }
        public double OptimaUkl()
        {
            // Uses k3 when the project diameter reaches DBig and k2 otherwise; for example k2 =
            // 2.5 and innerDia = 250 give 0.01.
            double kk = this.isMaxD() ? this.k3 : this.k2;
            return kk / this.trb.innerDia;
        }

     

        public bool inInterval(psm.piket ab, psm.piket AB)
        {
            // Two height bands overlap if an end height of either lies in the other's interval.
            // Checking both directions also catches a band lying wholly inside the other.
            return ab.InIntervalH_0(AB.H1.H) || ab.InIntervalH_0(AB.H2.H) || AB.InIntervalH_0(ab.H1.H) || AB.InIntervalH_0(ab.H2.H);
        }

        /// <summary>
        /// Returns true when the pipe's present axis, shifted and resized as below, overlaps no
        /// crossing's band. An empty or null pers passes.
        /// </summary>
        public bool ControlTruba(psm.piket[] pers, psm.Communic trb)
        {

            if (pers == null)
                return true;
            if (pers.Length == 0)
                return true;

            // The project diameter divided by 1000 is added to both axis heights to form Strb, the
            // line that is checked.
            double uzz = trb.GetProjectDia(false) / 1000d;

            psm.piket Strb = new psm.piket(trb.AXE.x, 0, new psm.descrH(trb.AXE.H1.H + uzz, "не определен"));
            Strb.Add(new psm.piket(trb.AXE.GetBase().x, 0, new psm.descrH(trb.AXE.GetBase().H1.H + uzz, "не определен")));

            //Для перевыбора диаметра 
            double TrD = trb.GetProjectDia(false) / 1000d;

            // Replaces the diameter with prFut.GetDF()/1000 and moves each end by the change in
            // half-diameter plus LY or RY divided by 1000. For example, 0.2 → 0.3 raises the start
            // by 0.05 + LY/1000.
            if (trb.IsFDia())
            {

                double f1 = TrD / 2d, f2;

                TrD = trb.prFut.GetDF() / 1000d;
                f2 = TrD / 2d;

                Strb.H1.H = Strb.H1.H -f1 + f2  + trb.prFut.LY/1000d;
                Strb.GetBase().H1.H = Strb.GetBase().H1.H - f1 +f2 + trb.prFut.RY / 1000d ;

            }
            if (trb.IsHOboyma())
            {
                // Runs after the F step, so f1 is half of whatever diameter that step left;
                // ObSize().y is used without the /1000 scaling.
                double f1 = TrD / 2d, f2;
                TrD = trb.prOboyma.ObSize().y;
                f2 = TrD / 2d;

                Strb.H1.H = Strb.H1.H - f1 + f2 + trb.prOboyma.LY / 1000d ;
                Strb.GetBase().H1.H = Strb.GetBase().H1.H - f1 + f2 + trb.prOboyma.RY/ 1000d ;
            }

            List<psm.piket> PipeCoords = new List<psm.piket>();

            foreach (psm.piket p in pers)
            {
                // Height of Strb at each crossing's x; PipeCoords[i] pairs with pers[i] by index.
                PipeCoords.Add(Strb.pGetCurrentH(p.x, false));
            }
      


            // The pipe is taken as the band from H1 − TrD up to H1. Any overlap with a crossing's
            // H1..H2 band rejects the placement.
            for (int i = 0; i < PipeCoords.Count; i++)
            {
                //Координаты типовых точек для перехвата: глубина, начало трубы, конец трубы

                double h = pers[i].H1.H, H = pers[i].H2.H,
                    H1 = (PipeCoords[i].H1.H),
                    H2 = (H1 - TrD);

                psm.piket R1 = new psm.piket(0, 0, new psm.descrH(H2, "не определен"), new psm.descrH(H1, "не определен"));
                psm.piket R2 = new psm.piket(0, 0, new psm.descrH(h, "не определен"), new psm.descrH(H, "не определен"));


                //если труба проходит под мин глубиной, то отказываем
                if (this.inInterval(R1, R2) == true)
                {
                    return false;
                }
            }
            return true;
        }   

        public psm.piket Execute(psm.piket[] pers, int modeUkl, double FirstUkl, bool asFirst, double ControlGlubina, PraviloUklonov pu)
        {
            // Horizontal run of the pipe, from the axis start x to its base x.
            double hordgle = this.trb.AXE.GetBase().x - this.trb.AXE.x;
            psm.descrH srtH = new psm.descrH(this.optimaH, "не определен");

            //Определим базовое значение уклона
            double dklon = modeUkl == 2? this.minUkl() : this.OptimaUkl();

            if(modeUkl == 3 && pu != null)
            {
                pu.SelectUklon(this.trb.GetProjectDia(false), ref dklon);
            }

            if(asFirst) { dklon = FirstUkl; }

            // Drop over the run; a run of 40 at slope 0.005 gives dk = 0.2, so optimaH 100 ends at
            // 99.8.
            double dk = hordgle * dklon;
            psm.descrH endH = new psm.descrH(this.optimaH - dk, "не определен");

            //Контроль выхода под минимальную глубину у арматуры
            psm.piket puuk = this.trb.BLK_RED_ZEM.GetBase(); //у арматуры нет оголовка

            // HErrVAl is the "no height" marker; ARM_H keeps it unless the armature base has a
            // height, and H2 wins over H1 when both are set.
            int ARM_h = psm_function_system.HErrVAl();
            double ARM_H = ARM_h;
            if(puuk != null)
            {
                if(puuk.H1 != null)  ARM_H = puuk.H1.H;
                if(puuk.H2 != null)  ARM_H = puuk.H2.H;
            }
            if(ARM_H != ARM_h)
            {
                // Depth at the armature is ARM_H − endH + sw/1000. With ARM_H 101, endH 99.8, sw 0
                // and ControlGlubina 1.5, ldob is 1.2, razn 0.3, endH becomes 99.5 and optimaH
                // 99.7.
                double ldob = ARM_H -endH.H + this.trb.sw/1000d;
                if(ldob < ControlGlubina)
                {
                    double razn = ControlGlubina - ldob;
                    endH.H = endH.H - razn;

                    // Raising from the new end by dk keeps the slope and stores the lowered start
                    // in optimaH.
                    this.optimaH = endH.H + dk;
                    srtH.H = this.optimaH;
                }

            }


            psm.piket AXE = new psm.piket(0, 0, srtH, endH);

            //Если труб для перехвата нет, то завершаем алгоритм
            if (pers == null)
                return AXE;
            if (pers.Length == 0)
                return AXE;

            //Сначала дополним оси учетом низа
            psm.piket RealAxe = new psm.piket(this.trb.AXE.x, 0, new psm.descrH(srtH.H + this.trb.sw / 1000d, "не определен"), null);
            RealAxe.Add(new psm.piket(this.trb.AXE.GetBase().x, 0, new psm.descrH(endH.H + this.trb.sw / 1000d, "не определен")));






            //Для перевыбора диаметра 
            double TrD = this.trb.GetProjectDia(false) / 1000d;

            //Если есть колодец Ф, то меняем диаметр возможных пересечений
            if (this.trb.IsFDia())
            {

                double f1 = TrD / 2d, f2;

                TrD = this.trb.prFut.GetDF() / 1000d;
                f2 = TrD / 2d;

                RealAxe.H1.H = RealAxe.H1.H - f1 + f2 + this.trb.prFut.LY / 1000d;
                RealAxe.GetBase().H1.H = RealAxe.GetBase().H1.H - f1 + f2 + this.trb.prFut.RY / 1000d;

            }

            if(this.trb.IsHOboyma())
            {
                double f1 = TrD / 2d, f2;
                TrD = this.trb.prOboyma.ObSize().y;
                f2 = TrD / 2d;

                RealAxe.H1.H = RealAxe.H1.H - f1 + f2 + this.trb.prOboyma.LY / 1000d;
                RealAxe.GetBase().H1.H = RealAxe.GetBase().H1.H - f1 + f2 + this.trb.prOboyma.RY / 1000d;
            }

            List<psm.piket> PipeCoords = new List<psm.piket>();

            foreach (psm.piket p in pers)
            {
                PipeCoords.Add(RealAxe.pGetCurrentH(p.x, false));
            }

            // Step of 0.0025 by which the whole line is lowered per pass. PipeCoords is computed
            // once and deltapl is subtracted evenly, so the slope stays dk.
            double coef = 0.001 * 2.5;
            double deltapl = 0;



            // No iteration cap: the loop exits only when a pass finds no overlap with any
            // crossing.
            while (true)
            {


                bool isinter = false;

                for (int i = 0; i < PipeCoords.Count; i++)
                {
                    //Координаты типовых точек для перехвата: глубина, начало трубы, конец трубы

                    double h = pers[i].H1.H, H = pers[i].H2.H,
                        H1 = (PipeCoords[i].H1.H - deltapl),
                        H2 = (H1 - TrD);

                    psm.piket R1 = new psm.piket(0, 0, new psm.descrH(H2, "не определен"), new psm.descrH(H1, "не определен"));
                    psm.piket R2 = new psm.piket(0, 0, new psm.descrH(h, "не определен"), new psm.descrH(H, "не определен"));


                    //если труба проходит под мин глубиной, то отказываем
                    if (this.inInterval(R1, R2) == true)
                    {
                        isinter = true;

                        break;
                    }
                }
                if(isinter == false)
                {
                    // Result is start optimaH − deltapl and end that minus dk; for deltapl 0.005
                    // and optimaH 99.7 with dk 0.2, it gives 99.695 and 99.495.
                    double dzz = this.optimaH - deltapl;
                    return new psm.piket(0, 0, new psm.descrH(dzz, "не определен"), new psm.descrH(dzz - dk, "не определен"));
                }

                deltapl = deltapl + coef; //увеличение глубины и проверка на пересечение

            }

        }


        /// <summary>
        /// Same search as Execute, but the heights run the other way: the returned piket and the
        /// checked line put the end height first and the start height second.
        /// </summary>
        public psm.piket ExecuteInvert(psm.piket[] pers, int modeUkl, double FirstUkl, bool asFirst,double ControlGlubina, PraviloUklonov pu)
        {
            double hordgle = this.trb.AXE.GetBase().x - this.trb.AXE.x;
            psm.descrH srtH = new psm.descrH(this.optimaH, "не определен");

            //Определим базовое значение уклона
            double dklon = modeUkl == 2 ? this.minUkl() : this.OptimaUkl();

            if (modeUkl == 3 && pu != null)
            {
                pu.SelectUklon(this.trb.GetProjectDia(false), ref dklon);
            }

            if (asFirst) { dklon = FirstUkl; }

            double dk = hordgle * dklon;
            psm.descrH endH = new psm.descrH(this.optimaH - dk, "не определен");

            //Контроль выхода под минимальную глубину у арматуры
            psm.piket puuk = this.trb.BLK_RED_ZEM; //у арматуры нет оголовка

            int ARM_h = psm_function_system.HErrVAl();
            double ARM_H = ARM_h;
            if (puuk != null)
            {
                if (puuk.H1 != null) ARM_H = puuk.H1.H;
                if (puuk.H2 != null) ARM_H = puuk.H2.H;
            }
            if (ARM_H != ARM_h)
            {
                double ldob = ARM_H - endH.H + this.trb.sw / 1000d;
                if (ldob < ControlGlubina)
                {
                    double razn = ControlGlubina - ldob;
                    endH.H = endH.H - razn;

                    this.optimaH = endH.H + dk;
                    srtH.H = this.optimaH;
                }

            }


            // endH comes first here, the reverse of Execute's order.
            psm.piket AXE = new psm.piket(0, 0, endH, srtH);

            //Если труб для перехвата нет, то завершаем алгоритм
            if (pers == null)
                return AXE;
            if (pers.Length == 0)
                return AXE;

            //Сначала дополним оси учетом низа
            psm.piket RealAxe = new psm.piket(this.trb.AXE.x, 0, new psm.descrH(endH.H + this.trb.sw / 1000d, "не определен"), null);
            RealAxe.Add(new psm.piket(this.trb.AXE.GetBase().x, 0, new psm.descrH(srtH.H + this.trb.sw / 1000d, "не определен")));


            //Для перевыбора диаметра 
            double TrD = this.trb.GetProjectDia(false) / 1000d;

            //Если есть колодец Ф, то меняем диаметр возможных пересечений
            if (this.trb.IsFDia())
            {

                double f1 = TrD / 2d, f2;

                TrD = this.trb.prFut.GetDF() / 1000d;
                f2 = TrD / 2d;

                RealAxe.H1.H = RealAxe.H1.H - f1 + f2 + this.trb.prFut.LY / 1000d;
                RealAxe.GetBase().H1.H = RealAxe.GetBase().H1.H - f1 + f2 + this.trb.prFut.RY / 1000d;

            }



            List<psm.piket> PipeCoords = new List<psm.piket>();

            foreach (psm.piket p in pers)
            {
                PipeCoords.Add(RealAxe.pGetCurrentH(p.x, false));
            }

            double coef = 0.001 * 2.5;
            double deltapl = 0;



            while (true)
            {


                bool isinter = false;

                for (int i = 0; i < PipeCoords.Count; i++)
                {
                    //Координаты типовых точек для перехвата: глубина, начало трубы, конец трубы

                    double h = pers[i].H1.H, H = pers[i].H2.H,
                        H1 = (PipeCoords[i].H1.H - deltapl),
                        H2 = (H1 - TrD);

                    psm.piket R1 = new psm.piket(0, 0, new psm.descrH(H2, "не определен"), new psm.descrH(H1, "не определен"));
                    psm.piket R2 = new psm.piket(0, 0, new psm.descrH(h, "не определен"), new psm.descrH(H, "не определен"));


                    //если труба проходит под мин глубиной, то отказываем
                    if (this.inInterval(R1, R2) == true)
                    {
                        isinter = true;

                        break;
                    }
                }
                if (isinter == false)
                {
                    double dzz = this.optimaH - deltapl;
                    // Returns the lowered end height first and the lowered start height second.
                    return new psm.piket(0, 0, new psm.descrH(dzz - dk, "не определен"), new psm.descrH(dzz, "не определен"));
                }

                deltapl = deltapl + coef; //увеличение глубины и проверка на пересечение

            }

        }
    }
}
