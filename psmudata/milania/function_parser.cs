/*
 * Parses typed descriptions of pipe cross-sections and pipe threads into object models.
 * Sec_functions.CreateSec splits a section text into rows separated by '+'. Each row holds a
 * diameter list, which may use the "count X diameter" shorthand, an optional height after '/', and
 * an alignment letter. A second text supplies the gaps within each row. The result is a
 * NetWork_Sec that owns TrbString rows of PipePos items, and each row reads the whole section's
 * width back through its Parent to place its pipes. DiamsParser normalises a thread string into
 * the shared static Diams list of diameter:wall:insulation entries, and its key-press handler
 * rewrites typed characters into the separators the parser expects.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Forms;

namespace milania
{
    public static class Sec_functions
    {
        private const Char X_LAT = 'X';
        /// <summary>
        /// Uppercases the text first, so lowercase x also becomes the Latin X. The Cyrillic Х and
        /// '*' are mapped to the Latin X too, which makes "3*100" and "3х100" split the same way.
        /// </summary>
        private static String ReplaceX(String s)
        {
            s = s.ToUpper();
            char[] arrayCharX = new char[] { 'X', 'Х', '*' };
            foreach (Char c in arrayCharX)
                s = s.Replace(c, 'X');
            return s;
        }
 
        /// <summary>
        /// Expands tokens into a flat list of integers. A plain integer is added once, and a
        /// "countXdiameter" token adds the diameter count times, so ["100", "2x50"] gives [100, 50,
        /// 50]. A token that fits neither form is dropped, because a token with no X makes data2[1]
        /// throw and the catch swallows it. An empty token is dropped the same way.
        /// </summary>
        private static List<int> Get_Str(String[] data)
        {
            List<int> lint = new List<int>();
            foreach (string s in data)
            {
                int num = 0;
                if (int.TryParse(s.Trim(), out num))
                {
                    lint.Add(num); continue;
                }
                else
                    try
                    {
                        string[] data2 = ReplaceX(s).Split(new Char[] { 'X' });
                        int kol = 0;
                        int pipeD = 0;
                        // The diameter is parsed before the count. A count of zero or less adds
                        // nothing.
                        if (int.TryParse(data2[1], out pipeD))
                            if (int.TryParse(data2[0], out kol))
                            {
                                for (int i = 0; i < kol; i++) lint.Add(pipeD);
                            }
                    }
                    catch
                    {
                    }
            }
            return lint;
        }

        /// <summary>
        /// Trace for d1 = "R2x100,50/300+150" and d2 = "20,30". Row 0 becomes right-aligned with H
        /// = 300, pipes [100, 100, 50] and gaps [20, 30]. Row 1 has no matching d2 entry, so it
        /// gets H = 0, pipe [150] and no gaps.
        /// </summary>
        public static NetWork_Sec CreateSec(String d1, String d2)
        {

            string[] strPipes = d1.Split(new Char[] { '+' });
            string[] strProts = d2.Split(new Char[] { '+' });
            NetWork_Sec fields = new NetWork_Sec();
            List<TrbString> ltrbStr = new List<TrbString>();
            for (int indString = 0; indString < strPipes.Length; indString++)
            {
                string trubPipeData = strPipes[indString].ToUpper();
                string flRlAligment = "C";
                // The letters are tested in order R, L, C, so a row containing both R and L ends
                // up "L". C is already the default and is only stripped.
                if (trubPipeData.IndexOf("R") != -1)
                {
                    flRlAligment = "R";
                    trubPipeData = trubPipeData.Replace("R", "");
                }

                if (trubPipeData.IndexOf("L") != -1)
                {
                    flRlAligment = "L";
                    trubPipeData = trubPipeData.Replace("L", "");
                }

                if (trubPipeData.IndexOf("C") != -1)
                {
                    trubPipeData = trubPipeData.Replace("C", "");
                }


                string ProtectData = "";
                try
                {
                    // A row with no matching entry in d2 throws an index exception here, which
                    // leaves ProtectData empty.
                    ProtectData = strProts[indString];
                }
                catch
                {
                }
                string[] Parts = trubPipeData.Split(new Char[] { '/' });

                int H = 0;

                try
                {
                    // When the row has no '/', Parts[1] throws and H stays 0.
                    int.TryParse(Parts[1], out H);
                }
                catch
                {
                }
                string[] dataPos = Parts[0].Split(new Char[] { ',' });
                string[] dataPosProts = ProtectData.Split(new Char[] { ','});
 
                List<int> StringsPipe = Get_Str(dataPos);
                List<int> Offset = Get_Str(dataPosProts);
                List<PipePos> ltrubs = new List<PipePos>();
                
                // Gaps are used only when there is exactly one fewer gap than pipes, and the last
                // pipe then gets 0. With any other count, every gap is 0; for example, 3 pipes
                // with 1 gap gives no gaps at all.
                if (StringsPipe.Count - 1 == Offset.Count)
                {
                    for (int indTrub = 0; indTrub < StringsPipe.Count; indTrub++)
                        ltrubs.Add(new PipePos( indTrub == StringsPipe.Count - 1 ? 
                            0 : Offset[indTrub], StringsPipe[indTrub], 0));
                }
                else {

                    for (int indTrub = 0; indTrub < StringsPipe.Count; indTrub++)
                        ltrubs.Add(new PipePos(0, StringsPipe[indTrub], 0)); 
                    
                    }

                // Each row gets the section object before RecTrubs is set. Rows can therefore call
                // Parent.SecW() only after CreateSec returns.
                TrbString rtrsp = new TrbString(ltrubs, H, flRlAligment, fields);
                ltrbStr.Add(rtrsp);                 
            }

            fields.RecTrubs = ltrbStr;
            return fields;
        }
    }

    public class MaterialInfo
    {
        public String Name;  //материал 
        public double massa_1m;
    }

    public class GabaritInfo
    {
        private int diam;
        private double sw;
        private int widht;
        public GabaritInfo(int d, double _sw = 0.0, int w = 0)
        {
            diam = d;
            sw = _sw;
            widht = w;
        }
    }

 
    public class IzdelieInfo
    {
        public string Name; //изделие
        public MaterialInfo mater;
        public GabaritInfo size;
        public string MarkaName;
        public string GOST_TU;
        public IzdelieInfo(int d, double sw = 0.0, int w = 0)
        {
            size =  new GabaritInfo(d, sw, w);
        }

    }

    public class PipeData
    {
        public IzdelieInfo pipe;     
        public IzdelieInfo protect;
        public IzdelieInfo rect;
        /// <summary>
        /// rect is created only when both h and w are positive; otherwise it stays null.
        /// </summary>
        public PipeData (int d, int dfut = 0, int h=0 , int w = 0)
        {  
            pipe =  new IzdelieInfo(d, 0.0, 0);
            protect = new IzdelieInfo(dfut, 0.0, 0);
            if (h > 0 && w > 0)
            rect = new IzdelieInfo(h, 0.0, w);            
        }


        /// <summary>
        /// Expects "diameter:protect". A missing or non-numeric part leaves 0, because ls[1] throws
        /// when there is no ':' and the catch swallows it. rect stays null here.
        /// </summary>
        public PipeData(string data)
        {
            int diameter = 0;
            int diamFut = 0;
            string[] ls = data.Split(new Char[] { ':' });
            try
            { int.TryParse(ls[0].Trim(), out diameter); }
            catch
            { }
            try 
            {
                int.TryParse(ls[1].Trim(), out diamFut);              
            }
            catch
            { }
            pipe = new IzdelieInfo(diameter, 0.0, 0);
            protect = new IzdelieInfo(diamFut, 0.0, 0);             
        }
    }

    public class PipePos
    {        
        public PipeData data;
        public int offsetX;
        public int diam;
        /// <summary>
        /// offsetX is the gap that follows this pipe in its row, as posPipe and W add it after the
        /// diameter. Dfut becomes the protect diameter.
        /// </summary>
        public PipePos(int dX, int D, int Dfut)
        {
            data = new PipeData(D,Dfut,0,0);
            offsetX = dX;
            diam = D;            
        }
    }

    public class TrbString
    {
        public NetWork_Sec Parent;
        public string aligment;
        public List<PipePos> trubs;
        public int h;
        public TrbString(List<PipePos> Trubs, int H, string alg, NetWork_Sec par)
        {
            trubs = Trubs;
            h = H;
            aligment = alg;
            Parent = par;
        }

        /// <summary>
        /// Finds the row's left edge, then walks the pipes, adding each pipe's diameter plus its
        /// gap, and returns the centre of pipe ind. Values are scaled by 1/1000, so /2000 is half
        /// of that. Example with pipes [100, 100, 50], gaps [20, 30, 0], W = 300, centred and axeX
        /// = 0: the left edge is -0.15, and the centres are -0.1, 0.02 and 0.125. An index outside
        /// the row returns 0.
        /// </summary>
        public double posPipe(int ind, double axeX)
        {
           double res = axeX - W() / 2000d;
           // "L" aligns the row's left edge with the left edge of the widest row. "R" aligns the
           // right edges. Any other value centres the row on axeX.
           if (aligment == "L")
               res = axeX - Parent.SecW() / 2000d;
           if (aligment == "R")
               res = axeX + Parent.SecW() / 2000d - W()/1000d;
           for (int i = 0; i < trubs.Count; i++)
           {
               if (i == ind) return res + trubs[i].diam / 2000d;
               res += (trubs[i].offsetX + trubs[i].diam) / 1000d ;                         
           }
           return 0;
        }

        /// <summary>
        /// Positive when the pipe centre lies left of axeX.
        /// </summary>
        public double Offset_AxeX(int ind, double axeX)        
        {
            return axeX - posPipe(ind, axeX);
         }
         
        /// <summary>
        /// Returns 0 for an empty row.
        /// </summary>
        public int MaxD()
        {
           int d =0;
           foreach (PipePos p in trubs)
           d = Math.Max(d, p.diam);
           return d;
        }   

        /// <summary>
        /// Sums diameters and gaps. CreateSec gives the last pipe a gap of 0, so this is the full
        /// row width.
        /// </summary>
        public int W()
        {
            int wdth = 0;
            foreach (PipePos p in trubs)
               wdth += p.diam + p.offsetX;
            return wdth;
        }
    }

    public class NetWork_Sec
    {
        public List<TrbString> RecTrubs;
        public NetWork_Sec(List<TrbString> str)
        {
            RecTrubs = str;
        }
        public NetWork_Sec()
        {
          
        }
        /// <summary>
        /// Width of the widest row. RecTrubs must be assigned first, since foreach over null
        /// throws.
        /// </summary>
        public int SecW()
        {
            int res = 0;
            foreach (TrbString _Trb in RecTrubs)
                res = Math.Max(res, _Trb.W());
            return res;
        }
        /// <summary>
        /// Adds each row's largest diameter plus its h, so rows with max diameters 100 and 150 and
        /// heights 300 and 0 give 550.
        /// </summary>
        public int SecH()
        {
            int res = 0;
            foreach (TrbString _Trb in RecTrubs)
                res += _Trb.MaxD() + _Trb.h;
            return res;
        }
    }

    public class PipeThread
    {
        public double Diam;
        public double sw;
        public double DaimIzol;
        public PipeThread(double Dia, double _sw, double Izo)
        {
            Diam = Dia;
            sw = _sw;
            DaimIzol = Izo;
            
        } 
    }


    public static class DiamsParser
    {
        public const Char LAT_X = 'X';
        public const Char RUS_X = 'Х';
        public const Char SEP_T = ':';
        /// <summary>
        /// The comparisons use '&lt;', so the largest count accepted is 15.
        /// </summary>
        public const int MAX_T = 16; //максимум трубок в сечении

        /// <summary>
        /// Shared by all callers. Each parser call replaces it, because CountT assigns a new list.
        /// </summary>
        public static List<PipeThread> Diams;
        
        /// <summary>
        /// First tries the repeated form handled by CountT, such as "3X57:3.5", which gives three
        /// copies. When that yields 0, it treats the text as space-separated specs, so "57:3 89:4"
        /// gives two threads. The fallback appends to the fresh list that CountT just created.
        /// </summary>
        public static bool parser(string s)
        {
            string str = StdStr(s);
            
            int Count = CountT(str, ref Diams);
            
            if (Count == 0)
            {
                string[] lstr = str.Split(new Char[] { ' ' });
                foreach (string tr in lstr)
                {
                    PipeThread pp = GetDiams(tr);
                    if (pp != null) Diams.Add(pp);
                }
                Count = Diams.Count;
            }

            return (Count > 0);
        }
        /// <summary>
        /// getval is written whenever parsing succeeds, even above 12000. The return value reports
        /// the 12000 limit, but GetDiams does not look at it.
        /// </summary>
        public static bool NumericValid(string s, ref double getval)
        {
            double val = 0;
            if (double.TryParse(s, out val))
            {
                getval = val;
                return (val <= 12000 );
            }
            else return false;
        }

        /// <summary>
        /// Возвращает параметры нити в формате X:X:X
        /// </summary>
        /// <param name="s"></param>
        /// <returns></returns>
        public static PipeThread GetDiams(string s)
        {
            // Parts beyond the third are ignored, and missing parts stay 0. The method returns
            // null when the diameter is not positive, for example for "0:3" or "ABC".
            s = s.Trim();
            string[] ls = s.Split(new Char[] { ':' });
            double[] data = new double[3]; 
            for (int i_s = 0; i_s < ls.Length; i_s++) 
                if (i_s <= 2)
                    NumericValid(ls[i_s], ref data[i_s]);            
            if (data[0] > 0)
                return new PipeThread(data[0], data[1], data[2]);
            return null; 
        }
        /// <summary>
        /// Accepts "countXspec" or "specXcount", testing the count-first form first. For "2X3" that
        /// gives two threads of diameter 3. For "57X2", 57 is not below MAX_T, so the second form
        /// applies and gives two threads of diameter 57. Text matching neither form returns 0 with
        /// Dms empty.
        /// </summary>
        public static int CountT(string s, ref List<PipeThread> Dms)
        {
            string[] sT = s.Split(new Char[] { 'X' });
            Dms = new List<PipeThread>();            
            int kol = 0;
            int local = kol;
             try
            { 
                if (int.TryParse(sT[0], out local))
                    if (local < MAX_T)
                    {
                        try
                        {
                            PipeThread p = GetDiams(sT[1]);
                            if (p == null) return 0;
                            for (int i = 0; i < local; i++) Dms.Add(p);
                            return local;
                        }
                        catch
                        {
                            return 0;
                        }
                    }

                if (sT.Length > 1)
                    if (int.TryParse(sT[1], out local))
                        if (local < MAX_T)
                        {
                            try
                            { 
                                PipeThread p = GetDiams(sT[0]);
                                if (p == null) return 0;
                                for (int i = 0; i < local; i++) Dms.Add(p);
                                return local;
                            }
                            catch
                            {
                                return 0;
                            }
                        }
            }
            catch
            { }
            return kol;
        }
        /// <summary>
        /// Collapses spaces before the other replacements, so a single space remains the thread
        /// separator. The " :" and ": " replacements then remove spaces around colons. Commas and
        /// dots become the current culture's decimal separator, so double.TryParse in NumericValid
        /// accepts either.
        /// </summary>
        public static string StdStr(string s)
        {

            s = s.Trim().ToUpper();
            while (s.IndexOf("  ") != -1)
                s = s.Replace("  ", " ");
            string sep = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            s = s.Replace("Ю", ".");
            s = s.Replace("/", ".");
            s = s.Replace("Б", ".");
            s = s.Replace(';', SEP_T);
            
            s = s.Replace(" :", SEP_T.ToString());
            s = s.Replace(": ", SEP_T.ToString());
            s = s.Replace("Ж", SEP_T.ToString());
            s = s.Replace("Ч", LAT_X.ToString());
            s = s.Replace("{", LAT_X.ToString());
            s = s.Replace("[", LAT_X.ToString());
            s = s.Replace(",", sep).Replace(".", sep);            

            s = s.Replace(RUS_X, LAT_X);
            ReplaceDbl(ref s);
            return s;

        }

        /// <summary>
        /// Loops because one Replace is not enough for longer runs: "XXX".Replace("XX", "X") gives
        /// "XX", and a second pass gives "X".
        /// </summary>
        public static void ReplaceDbl(ref string s)
        {
            char[] separators = new char[] { 'X', SEP_T, '.', '+' };
            foreach (char sep in separators)
            {
                string s_replace = sep.ToString()+ sep.ToString();
                while (s.IndexOf(s_replace) != -1) s = s.Replace(s_replace , sep.ToString());
            }
        }


        /// <summary>
        /// Diams is null only until the first parser call, since CountT always assigns a list.
        /// </summary>
        public static string Result()
        {
            string thtr = "";
            if (Diams == null) return "ошибка ввода";
            foreach (PipeThread p in Diams)
                thtr += p.Diam.ToString() + " x " + p.sw.ToString() + " ("
                    + p.DaimIzol.ToString() + ") " + '\n';                 
 
            return "количетво нитей: " + Diams.Count.ToString() + '\n' +
                "Трубы:" + '\n' + thtr;
        }

        /// <summary>
        /// Remaps typed characters so the box already holds '.', ':' and 'X'. The character is
        /// compared after uppercasing, so lowercase input matches. A character that matches nothing
        /// is left as typed, including its case.
        /// </summary>
        public static void TXT_KeyPress(object sender, KeyPressEventArgs e)
        {
            char c = e.KeyChar.ToString().ToUpper().ToCharArray()[0];
            if (c== 1070) e.KeyChar = '.';
            if (c == '/') e.KeyChar = '.';
            if (c == 1041) e.KeyChar = '.';
            if (c == '<') e.KeyChar = '.';
            if (c == '>') e.KeyChar = '.';
            if (c == '?') e.KeyChar = '.';
            if (c == ';') e.KeyChar = SEP_T;
            if (c == 1046) e.KeyChar = SEP_T; 
            if (c == 1063) e.KeyChar = LAT_X;
            if (c == '{') e.KeyChar = LAT_X;
            if (c == '[') e.KeyChar = LAT_X;
            if (c == RUS_X) e.KeyChar = LAT_X;
        }
    }
}
