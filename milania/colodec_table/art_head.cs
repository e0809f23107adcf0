/*
 * Describes the fields, cell values and text formatting of a generated AutoCAD table. FieldData
 * carries a unit, rounding, name and default text, and getData_Info picks a value for it from a
 * DataColdec object by testing substrings of Name. CellData holds one value with its field and
 * Formating, turns it into text through Data, and writes that text into a Table cell while raising
 * running width and height maxima. SetHeader must be called before getData_Info for the lookup to
 * see its header's title text; otherwise the lookup runs with an empty string. Formating is a
 * serializable set of color index, vertical flag and text height.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.Colors;
using System.Windows.Forms;

using System.Xml.Serialization;

using obmevel.psm_knl.psm_css;
using obmevel.psm_knl.Utils;
using obmevel.psm_knl;

using acaDb = Autodesk.AutoCAD.DatabaseServices;


namespace colodec_table
{
    [Serializable]
    public class FieldData
    {
        public EdIzm EdIzm;
        public int Rnd;
        public string Name;
        public string defval;

        /// <summary>
        /// MyHeader is private and XmlIgnore, so it is not serialized and stays null after loading
        /// until SetHeader is called again.
        /// </summary>
        [XmlIgnore]
         TabHeader MyHeader;
        public List<FieldData> Variants;

        public FieldData()
        {
        }
        /// <summary>
        /// With the defaults, values are rounded to 0 decimal places, the fallback text is "-", and
        /// Variants stays null.
        /// </summary>
        public FieldData(string n, EdIzm ei, List<FieldData> vars = null, int rnd = 0, string def = "-")
        {
            Variants = vars;
            Name = n;
            Rnd = rnd;
            EdIzm = ei;
            defval = def;
        }
        public void SetHeader(TabHeader t)
        {
            MyHeader = t;
        }
        /// <summary>
        /// Checks run in order and the first substring match wins, so "1.1." with its trailing dot
        /// is checked before the shorter patterns. The 1.x, 2.1 and 2.4 cases return before the
        /// connector list is built. For example, Name "2.1 ..." with header text "3" returns
        /// dc.GetElementCount("3").
        /// </summary>
        public string getData_Info(obmevel.psm_knl.psm_Kernel.DataColdec dc)
        {
            string data="";
            try
            {
                // If MyHeader or its Hdata is null, the exception is swallowed and data stays
                // empty, so the selector branches below find no match.
                data = MyHeader.Hdata.Data();
            }
            catch { }

            if (Name.IndexOf("1.1.") != -1) return dc.Col_Number;
            if (Name.IndexOf("1.2.") != -1) return "I";
            if (Name.IndexOf("1.3.") != -1) return dc.Obetonirovanie;
            if (Name.IndexOf("1.4.") != -1) return dc.Osnovanie;
            if (Name.IndexOf("1.5.") != -1) return dc.Pokrytie;
            if (Name.IndexOf("1.6.") != -1) return defval;

            if (Name.IndexOf("2.1") != -1) return dc.GetElementCount(data);
            if (Name.IndexOf("2.4") != -1) return dc.SkobaCount();

            List<obmevel.psm_knl.psm_Kernel.InfoConn> cl=new List<obmevel.psm_knl.psm_Kernel.InfoConn>();

            // cl is filled by reference, then the main connector is chosen from it. CalcDh runs on
            // every connector against the main one's otm before the 6.9 branch reads PresentdH.
            obmevel.psm_knl.psm_Kernel.psm_connector_nodes.GetDiaConnAll(dc,ref cl);

            obmevel.psm_knl.psm_Kernel.InfoConn mc=obmevel.psm_knl.psm_Kernel.psm_connector_nodes.GetMainTrbInfo(cl);

            foreach(obmevel.psm_knl.psm_Kernel.InfoConn co in cl)
            {
                co.CalcDh(mc.otm);
            }

            if (Name.IndexOf("6.3") != -1) return mc.Presentlot();
            
            if (Name.IndexOf("5.2") != -1) return mc.PresentDia();
            if (Name.IndexOf("6.5") != -1 || Name.IndexOf("6.6") != -1)
            {
                obmevel.psm_knl.psm_Kernel.Colodec_Izdelie dno=dc.GetElemDno();

                double elHeight = 0;

                // When GetElemDno returns null, elHeight stays 0 and only the clearance is
                // subtracted.
                if (dno != null)
                {
                    elHeight = dno.Gabarit.Y / 1000;
                }

               
                if (Name.IndexOf("6.5") != -1) return dc.OtmNizPer();

                // Example: with otm 100.5, cZazor/2000 yielding 0.05 and elHeight 0.2, ot is
                // 100.25 and is returned as "100,25".
                double ot = mc.otm - dc.cZazor/2000 - elHeight;

                if (Name.IndexOf("6.6") != -1) return Math.Round(ot, 2).ToString().Replace(".",",");

            }

            if (Name.IndexOf("6.4") != -1)
            {
                try
                {

                    // Header text "1", "2" or "3" selects connector 0, 1 or 2. An index past the
                    // end of the list throws, is caught, and control falls through to the
                    // remaining checks.
                    if (data == "1")
                    {
                        return cl[0].Presentlot();
                    }
                    if (data == "2")
                    {
                        return cl[1].Presentlot();
                    }
                    if (data == "3")
                    {
                        return cl[2].Presentlot();
                    }
                }
                catch { } 
            }


            if (Name.IndexOf("5.3") != -1)
            {
                try
                {

                    if (data == "1")
                    {
                        return cl[0].PresentDia();
                    }
                    if (data == "2")
                    {
                        return cl[1].PresentDia();
                    }
                    if (data == "3")
                    {
                        return cl[2].PresentDia();
                    }
                }
                catch { } 
            }
            if (Name.IndexOf("6.9") != -1)
            {
                try
                {

                    // Works like the 6.4 branch, but matches the upper-cased header text against
                    // three labels ending in 1, 2 and 3.
                    if (data.ToUpper() == "Н1")
                    {
                        return cl[0].PresentdH();
                    }
                    if (data.ToUpper() == "Н2")
                    {
                        return cl[1].PresentdH();
                    }
                    if (data.ToUpper() == "Н3")
                    {
                        return cl[2].PresentdH();
                    }
                }
                catch { } 
            }
            if (Name.IndexOf("5.1") != -1) return dc.cDia.ToString();
            if (Name.IndexOf("5.7") != -1) return dc.GetWorkH().ToString();
            if (Name.IndexOf("5.8") != -1) return dc.GetHGorlovina_With_PP(PP.BETON100x15).ToString();
            if (Name.IndexOf("5.9") != -1) return dc.GetHGorlovina_Ring(PP.BETON100x15).ToString();

            if (Name.IndexOf("6.7") != -1)
            {
                int h = dc.GetHFull();
                 
                // Dividing by 1000.0 keeps the division floating-point: 2350 becomes 2.35 and is
                // shown as "2,35".
                double mh = h / 1000.0d;

                return Math.Round(mh, 2).ToString().Replace(".", ",");
            }
             
            if (Name.IndexOf("6.8") != -1)
            {
                    double zem = Math.Round(dc.Hzem0.H1.H, 2);
                    double otm = Math.Round( mc.otm, 2);
                    // Both operands are rounded before subtracting. Example: 105.437 and 102.1
                    // give 105.44 - 102.1 = 3.34, shown as "3,34".
                    double e = Math.Round(zem - otm, 2);

                return e.ToString().Replace(".",",");
            }

            if (Name.IndexOf("6.2") != -1) return Math.Round(dc.Hzem0.H1.H, 2).ToString().Replace(".", ",");  

            // An unmatched name gives "-" regardless of defval.
            return "-" ;
        }
        /// <summary>
        /// Maps each unit to its display abbreviation; none and any value outside the enum give an
        /// empty string.
        /// </summary>
        public string presentEdIzm()
        {
            switch (EdIzm)
            {
                case EdIzm.m:
                    return "м";
                case EdIzm.mm:
                    return "мм";
                case EdIzm.m2:
                    return "м2";
                case EdIzm.ga:
                    return "га";
                case EdIzm.m3:
                    return "м3";
                case EdIzm.kg:
                    return "кг.";
                case EdIzm.tn:
                    return "т.";
                case EdIzm.unit:
                    return "шт.";
                case EdIzm.none:
                    return "";
                default:
                    return "";
            }
        }
    }

    /// <summary>
    /// Data reads Field for doubles and for unmatched values, so Field must be set before those
    /// cases occur. The parameterless constructor leaves it null.
    /// </summary>
    [Serializable]
    public class CellData
    {
        public Formating frm;

        public FieldData Field;
        public object value;

        /// <summary>
        /// The type is tested in the order int, double, string. A double is rounded to Field.Rnd
        /// digits, so 3.14159 with Rnd 2 gives 3.14. Any other type, including null or a boxed
        /// float, yields Field.defval.
        /// </summary>
        public string Data()
        {
            if (value is int)
            {
                // An int is shown through an Int32 conversion, so negative values are kept.
                return Convert.ToInt32(value).ToString();
            }
            if (value is double)
            {
                return Math.Round(Convert.ToDouble(value), Field.Rnd).ToString();
            }
            if (value is string)
            {
                return (value as string).ToString();
            }
            return Field.defval;
        } 
        public CellData()
        {
            frm = new Formating();
        }
        public CellData(FieldData f, object val, Formating frmt = null)
        {
            Field = f;
            value = val;
            frm = frmt == null ? new Formating() : frmt;
        }

        /// <summary>
        /// The caller passes wMax and hMax in and reads them back after a run of cells, so each
        /// call can only raise them. Any exception leaves them as they were after the last update.
        /// </summary>
        public void SetFormatData(Cell cell, ref double wMax, ref double hMax)
        {
            try
            {
                // Устанавливаем количество содержимого в одну ячейку
                cell.Contents.Add();
                // Index 0 refers to the content slot created by Add just above.
                cell.Contents[0].TextString = Data();
                cell.Contents[0].ContentColor = Color.FromColorIndex(ColorMethod.ByAci, frm.color);
                cell.Contents[0].Rotation = frm.isVertical ? Math.PI / 2 : 0;
                double fh = 2.5;
                try
                {
                    fh = frm.htxt;
                }
                catch { }
                cell.Contents[0].TextHeight = fh;
                cell.Alignment = CellAlignment.MiddleCenter;

                // Estimated width is one text height per character plus one. Example: "12.5" (4
                // characters) at height 2.5 gives 12.5.
                double wMin = (Data().Length + 1.0) * frm.htxt;

                if (frm.isVertical)
                {
                    // For rotated text, the estimated height is half a text height per character:
                    // 4 characters at 2.5 give 5.
                    double Hnormal = Data().Length * (frm.htxt / 2);
                    hMax = Math.Max(hMax, Hnormal);
                }

                wMax = Math.Max(wMax, wMin);

            }
            catch { }
        }
    }
    [Serializable]
    public class Formating
    {
        public short color;
        public bool isVertical;
        public double htxt;

        /// <summary>
        /// Both constructors give color 7, height 2.5 and horizontal text when called without
        /// arguments.
        /// </summary>
        public Formating()
        {
            color = 7;
            htxt = 2.5;
        }
        public Formating(short Color = 7, bool isVert = false, double htxt=2.5)
        {
            this.color   = Color;
            isVertical = isVert;
            this.htxt=htxt;
        }

    }
}
