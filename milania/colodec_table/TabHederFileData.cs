/*
 * Models a header tree for an AutoCAD Table and fills its cells. A TabHeader node holds a heading
 * CellData and a list of data CellData, and child headers are linked through Add. Left, MaxColumn
 * and Level work out a node's column offset, leaf-column width and depth from that tree. Values
 * usually come from FieldData.getData_Info, which picks what to return from a DataColdec by
 * substrings of the field Name. AddData must run before FillData, since it creates the data list
 * and binds the FieldData to its header; FillData then writes each CellData into consecutive rows
 * of one column through SetFormatData and sets the column width.
 */
using Autodesk.AutoCAD.ApplicationServices;

using Autodesk.AutoCAD.Colors;

using Autodesk.AutoCAD.DatabaseServices;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;

namespace colodec_table
{
    // CellData.format.
    // Описывает формат текстовой ячейки
    [Serializable]
    public class Formating
    {
        /// <summary>
        /// AutoCAD Color Index, applied through Color.FromColorIndex in SetFormatData; the default
        /// 7 is the index the existing comment calls white.
        /// </summary>
        public short color;
        public bool isVertical;
        /// <summary>
        /// Text height written to the cell content; SetFormatData also multiplies it by the text
        /// length to estimate column width.
        /// </summary>
        public double htxt;
        /// <summary>
        ///     Формат ячейки
        /// </summary>
        public Formating()
        {
            // XmlSerializer needs this parameterless constructor; new Formating() binds here
            // rather than to the all-optional overload, and isVertical stays false.
            color = 7;// белый цвет
            htxt = 2.5;// высота 2.5 м
        }
        /// <summary>
        /// Same defaults as the parameterless constructor, but any of them can be overridden by
        /// name or by position.
        /// </summary>
        public Formating(short Color = 7, bool isVert = false, double htxt = 2.5)
        {
            color = Color;
            this.isVertical = isVert;
            this.htxt = htxt;
        }
    }

    // Заголовки (подзаголовки) в таблице    
    [Serializable]
    public class TabHeader
    {        
        // если true то заполнение данными идет снизу вверх
        public bool IsVertical;
        /// <summary> Сумма всех значений в этом заголовокe </summary>
        [XmlIgnore]
        public double Summ;
        // отрисовываемые данные в этом заголовке/подзаголовке
        public CellData Hdata;
        /// <summary>Данные
        /// которые необходмо скомпановать
        /// </summary>
        public List<CellData> data;
        // родитель
        [XmlIgnore]
        public TabHeader parent;
        // подзаголовок в заголовке
        public List<TabHeader> GrpSubLevel;
        // индекс позиции в подзаголовке
        [XmlIgnore]
        public int LeftIndex;
        public short color;
        /// <summary>
        /// Формат
        /// </summary>
        public Formating frm;
        /// <summary>
        /// ID
        /// </summary>
        public string ID;
        /// <summary>
        /// родитель ID
        /// </summary>
        public string parentID;

        /// <summary>
        /// Parameterless constructor for XML deserialization; it leaves ID, Hdata and frm null and
        /// registers the node in no TabShapka.
        /// </summary>
        public TabHeader() { }
        public bool isCellField()
        {
            // Throws NullReferenceException when Hdata is null, as after the parameterless
            // constructor.
            return this.Hdata.Field != null;
        }

        public string newID()
        {
            return Guid.NewGuid().ToString();
        }

        /// <summary>
        /// Создание узла заголовка(подзаголовка) в таблице
        /// </summary>
        /// <param name="Name">Примечание узла в таблице</param>
        /// <param name="orn">Отрисовываемые данные будут лежать сверху вниз</param>
        /// <param name="tabl">Таблица, в которой это будет храниться</param>
        /// <param name="parent_id">Родитель</param>
        /// <param name="f">Описывает характеристики данных которые будут храниться в заголовке</param>
        /// <param name="frmt">Формат ячейки для вывода данных</param>
        public TabHeader(
                string Name,
                int orn,
                TabShapka tabl,
                string parent_id = "-1",
                FieldData f = null,
                Formating frmt = null)
        {
            // A fresh GUID string per node, so parentID links survive XML serialization while the
            // XmlIgnore parent reference does not.
            ID = newID();
            LeftIndex = 0;
            // The heading cell stores Name as its value, so Data() returns it as text and
            // getData_Info reads it back as MainColName.
            Hdata = new CellData(f, Name, null);
            
            Hdata.frm = frmt;
            // Any nonzero orn marks the header vertical.
            IsVertical = orn == 0 ? false : true;

            parentID = parent_id;
            // CellData.Field
            Hdata.Field = f;
            // Hdata.frm keeps the raw frmt, possibly null, while frm falls back to a default
            // Formating.
            frm = frmt == null ? new Formating() : frmt;
            // Every header built with this constructor registers itself in the table's cells list,
            // child headers included, whether or not Add is called.
            tabl.cells.Add(this);
        }

        /// <summary>
        /// добавить подзаголовок в заголовок
        /// </summary>
        public void Add(ref TabHeader t)
        {
            if (GrpSubLevel == null)
                GrpSubLevel = new List<TabHeader>();

            // Linking order: parent reference, then the string ID used after deserialization, then
            // LeftIndex as the child's position before it is appended; e.g. the third child gets
            // LeftIndex 2, which Left() uses to count the siblings before it.
            t.parent = this;
            t.parentID = this.ID;
            t.LeftIndex = GrpSubLevel.Count;
            GrpSubLevel.Add(t);
        }
        /// <summary>
        /// Добавление данных 
        /// в заголовок.
        /// Тип данных (object)
        /// </summary>
        public void AddData(object val, Formating frmd = null)
        {
            try
            {
                // The list is created lazily here; FillData, summ and ColW iterate data without a
                // null check, so they need at least one AddData call first.
                if (data == null)
                {
                    data = new List<CellData>();
                }

                // Rebinds the shared FieldData to this header on every call so getData_Info can
                // read this header's text; if Hdata.Field is null the exception is shown in a
                // message box and no value is added.
                this.Hdata.Field.SetHeader(this);

                data.Add(new CellData(this.Hdata.Field, val, frmd));
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }
        /// <summary>заполняет конкретную ячейку таблицы
        /// который определены в то колонке column
        /// </summary>
        public void FillData(Table tab, int StartInd, int column)
        {
            // Rows are filled consecutively from StartInd, one row per data item, all in the same
            // column.
            int cnt = StartInd;
            double w = 0, h = 0;

            Cell cl;

            foreach (var d in data)
            {
                cl = null;

                cl = tab.Cells[cnt, column];

                // SetFormatData grows w to the widest estimated text in the column; h is collected
                // the same way for vertical text.
                if(cl!=null)
                d.SetFormatData(cl, ref w, ref h);

                cnt++;
            }

            var col = tab.Columns[column];

            // Column width becomes the largest estimate; an empty data list leaves it at 0.
            col.Width = w;
        }

        /// <summary>
        /// Column offset of this node in leaf columns: at each ancestor level it adds MaxColumn of
        /// every sibling placed before the current node. Example: LeftIndex 2 with earlier siblings
        /// spanning 1 and 3 columns, under a parent at LeftIndex 1 whose earlier sibling spans 2,
        /// gives 1 + 3 + 2 = 6.
        /// </summary>
        public int Left()
        {
            int l = 0;

            TabHeader prev = this;

            TabHeader pr = parent;

            while (pr != null)
            {
                for (int q = 0; q < prev.LeftIndex; q++)
                {
                    l += pr.GrpSubLevel[q].MaxColumn();
                }

                prev = pr;
                pr = pr.parent;
            }

            return l;
        }

        /// <summary>
        /// Вычесляет уровень залегания данных
        /// гарловок- подзаловок- ... ->данные
        /// </summary>
        public int Level()
        {
            // Counting starts at 1 for a root and adds one per ancestor, so a child of a root
            // returns 2.
            int i = 1;

            var journey = parent;

            while (journey != null)
            {
                i++;
                journey = journey.parent;
            }

            return i;
        }

        /// <summary>
        /// Number of leaf columns under this node: a node without sublevels counts as 1, otherwise
        /// CountColumn adds 1 per leaf at any depth. Example: sublevels [leaf, node with two
        /// leaves] give 3.
        /// </summary>
        public int MaxColumn()
        {
            if (GrpSubLevel == null) return 1;

            int i = 0;

            foreach (var n in GrpSubLevel)
            {
                n.CountColumn(ref i);
            }

            return i;
        }
        public void CountColumn(ref int Wmax)
        {
            if (this.GrpSubLevel != null)
            {
                foreach (var n in GrpSubLevel)
                {
                    n.CountColumn(ref Wmax);
                }
            }
            else
            {
                // Only leaves increment the counter; intermediate nodes just recurse.
                Wmax = Wmax + 1;
            }
        }

        /// <summary>
        /// Replaces both ',' and '.' with the current culture's decimal separator so either can be
        /// typed; a number holding both, like "1,234.5", becomes "1.234.5" under a '.' culture and
        /// then fails to parse.
        /// </summary>
        public string StdNum(string s)
        {
            string CurrentDecimalSeparator =
                    System.Globalization.CultureInfo.CurrentCulture.
                    NumberFormat.NumberDecimalSeparator;

            return s.Trim().
                    Replace(",", CurrentDecimalSeparator).
                    Replace(".", CurrentDecimalSeparator);
        }
        public double SetDouble(string s)
        {
            double q;
            // Text that still fails to parse after normalization counts as 0.0, e.g. the default
            // dash.
            if (double.TryParse(StdNum(s.Trim()), out q))
                return q;
            else
            {
                return 0.0;
            }
        }

        /// <summary>
        /// Sum of the parsed data texts; non-numeric entries add nothing.
        /// </summary>
        public double summ()
        {
            double s = 0;

            foreach (var t in data)
            {
                s += SetDouble(t.Data());
            }

            return s;
        }

        public double ColW()
        {
            double wmax = 0;
            foreach (var l in data)
            {
                // Estimates width at 0.3 units per character, so "12345" gives 1.5; an empty list
                // gives 0.
                wmax = Math.Max(wmax, l.Data().Length * 0.3);
            }
            return wmax;
        }
    }

    // Описывает характеристики данных
    [Serializable]
    public class FieldData
    {
        /// <summary>
        /// Header that last called AddData with this FieldData; XmlIgnore, so it is null after
        /// deserialization until SetHeader runs again.
        /// </summary>
        [XmlIgnore]
        TabHeader MyHeader;

        // Единица измерения 
        public EdIzm EdIzm;
        // точность округления
        public int Rnd;
        // название типа данных
        public string Name;

        // значение по умолчанию если прочерк
        public string defval;

        // описание типа данных
        // Если этот вариант используется
        // тогда все последующие атрибуты битые.
        public List<FieldData> Variants;
        /// <summary>
        /// Parameterless constructor for XML deserialization.
        /// </summary>
        public FieldData() { }
        public FieldData(string n, EdIzm ei,
                List<FieldData> vars = null,
                int rnd = 0,
                string def = "-"
                )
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
        /// Returns the display text for one field of a DataColdec by testing Name for code
        /// substrings in a fixed order. The first match wins, and because matching is by substring,
        /// a code also matches longer names that contain it. MainColName is the owning header's
        /// text, or empty when no header is bound. Names matching no code, and indexed lookups that
        /// fail, end in "-".
        /// </summary>
        public string getData_Info(obmevel.psm_knl.psm_Kernel.DataColdec dc)
        {
            int idex = 3;
            string MainColName = "";
            try { MainColName = this.MyHeader.Hdata.Data(); }catch { }

            if (this.Name.IndexOf("1.1.") != -1)
            {
                return dc.Col_Number;
            }
            if (this.Name.IndexOf("1.2.") != -1)
            {
                return "I";
            }
            if (this.Name.IndexOf("1.3.") != -1)
            {
                return dc.Obetonirovanie;
            }
            if (this.Name.IndexOf("1.4.") != -1)
            {
                return dc.Osnovanie;
            }
            if (this.Name.IndexOf("1.5.") != -1)
            {
                return dc.Pokrytie;
            }
            if (this.Name.IndexOf("1.6.") != -1)
            {
                return defval;
            }



            // Количество
            if (this.Name.IndexOf("2.1") != -1)
            {
                return dc.GetElementCount(MainColName);
            }            
            if (this.Name.IndexOf("2.4") != -1)
            {
                return dc.SkobaCount();
            }


            // Connection data is gathered only once the 1.x, 2.1 and 2.4 codes above have been
            // ruled out; idex 3 is passed both here and to the Present* calls below.
            var tar = new List<obmevel.psm_knl.psm_Kernel.InfoConn>();
            obmevel.psm_knl.psm_Kernel.psm_connector_nodes.GetDiaConnAll(dc, ref tar, idex);
            var maint = obmevel.psm_knl.psm_Kernel.psm_connector_nodes.GetMainTrbInfo(tar);

            // Each connection's height difference is computed relative to maint.otm before any
            // value is read.
            foreach (var trc in tar)
            {
                trc.CalcDh(maint.otm);
            }

            if (this.Name.IndexOf("6.3") != -1)
            {
                return maint.Presentlot(idex);
            }
            if (this.Name.IndexOf("5.2") != -1)
            {
                return maint.PresentDia();
            }
            if (this.Name.IndexOf("6.5") != -1 || this.Name.IndexOf("6.6") != -1)
            {
                var znizPer = dc.GetElemDno();
                double hznizPer = 0;

                // Without a bottom element the offset stays 0; otherwise it is the element's
                // Gabarit.Y divided by 1000.
                if (znizPer != null)
                    hznizPer = (znizPer.Gabarit.Y / 1000.0);

                if (this.Name.IndexOf("6.5") != -1)
                    return dc.OtmNizPer();

                // Example: maint.otm 100.50, cZazor 100 and hznizPer 0.20 give 100.50 - 0.05 -
                // 0.20 = 100.25, returned as "100,25" since '.' is replaced by ','.
                double otm = maint.otm - (dc.cZazor / 2.0 / 1000.0) - hznizPer;

                if (this.Name.IndexOf("6.6") != -1)
                    return Math.Round(otm,2).ToString().Replace(".", ",");
            }

            if (this.Name.IndexOf("6.4") != -1)
            {
                // MainColName "1" to "6" selects tar[0] to tar[5]; an index past the end of tar
                // throws, the empty catch swallows it and the checks below continue, ending in "-"
                // if nothing else matches.
                try
                {
                    if (MainColName == "1")
                    {
                        return tar[0].Presentlot(idex);
                    }
                    if (MainColName == "2")
                    {
                        return tar[1].Presentlot(idex);
                    }
                    if (MainColName == "3")
                    {
                        return tar[2].Presentlot(idex);
                    }
                    if (MainColName == "4")
                    {
                        return tar[3].Presentlot(idex);
                    }
                    if (MainColName == "5")
                    {
                        return tar[4].Presentlot(idex);
                    }
                    if (MainColName == "6")
                    {
                        return tar[5].Presentlot(idex);
                    }                   

                }
                catch { }

            }
            if (this.Name.IndexOf("5.3") != -1)
            {
                // Same indexed selection as for 6.4, but returning the connection's diameter text.
                try
                {
                    if (MainColName == "1")
                    {
                        return tar[0].PresentDia();
                    }
                    if (MainColName == "2")
                    {
                        return tar[1].PresentDia();
                    }
                    if (MainColName == "3")
                    {
                        return tar[2].PresentDia();
                    }
                    if (MainColName == "4")
                    {
                        return tar[3].PresentDia();
                    }
                    if (MainColName == "5")
                    {
                        return tar[4].PresentDia();
                    }
                    if (MainColName == "6")
                    {
                        return tar[5].PresentDia();
                    }
                   

                }
                catch { }
            }
            if (this.Name.IndexOf("6.9") != -1)
            {
                // Here the header text is compared upper-cased against "Н1" to "Н6", and the
                // height difference set by CalcDh is returned.
                try
                {
                    if (MainColName.ToUpper() == "Н1")
                    {
                        return tar[0].PresentdH(idex);
                    }
                    if (MainColName.ToUpper() == "Н2")
                    {
                        return tar[1].PresentdH(idex);
                    }
                    if (MainColName.ToUpper() == "Н3")
                    {
                        return tar[2].PresentdH(idex);
                    }
                    if (MainColName.ToUpper() == "Н4")
                    {
                        return tar[3].PresentdH(idex);
                    }
                    if (MainColName.ToUpper() == "Н5")
                    {
                        return tar[4].PresentdH(idex);
                    }
                    if (MainColName.ToUpper() == "Н6")
                    {
                        return tar[5].PresentdH(idex);
                    }				


                }
                catch { }
            }

            #region ДИАМЕТР
            if (this.Name.IndexOf("5.1")!=-1)
            {
                return dc.cDia.ToString();
            }
            if (this.Name.IndexOf("5.7") != -1)
            {
                return dc.GetWorkH().ToString();
            }
            #endregion

            #region Горловина

            if (this.Name.IndexOf("5.8") != -1)
            {
                return dc.GetHGorlovina_With_PP(30).ToString();
            }

            if (this.Name.IndexOf("5.9") != -1)
            {
                return dc.GetHGorlovina_Ring(30).ToString();
            }

            #endregion
            
            

            if (this.Name.IndexOf("6.7") != -1)
            {
                // GetHFull is divided by 1000 and rounded to two places; e.g. 2350 gives "2,35".
                int H = dc.GetHFull();
                double h2= ((double)H) / 1000.0;
                return Math.Round(h2, 2).ToString().Replace(".", ",");
            }

            #region Отметки

            if (this.Name.IndexOf("6.8") != -1)
            {
                // Both marks are rounded before subtracting; e.g. 152.347 and 150.1 give 152.35 -
                // 150.10 = 2.25, returned as "2,25".
                double Hall = Math.Round(dc.Hzem0.H1.H, 2);
                double otm = Math.Round(maint.otm, 2);
                double otHeit = Math.Round((Hall - otm), 2);

                return otHeit.ToString().Replace(".", ",");
            }

            if (this.Name.IndexOf("6.2") != -1)
            {
                return Math.Round(dc.Hzem0.H1.H, 2).ToString().Replace(".", ",");
            }

            #endregion

            // The fallback is a literal dash, not defval.
            return "-";
        }

        

        /// <summary>
        /// Возвращает единицу измерения в относительном выражении
        /// /м/мм/м2/м3/шт/кг
        /// </summary>
        public string presentEdIzm()
        {
            // Unlisted values and none both map to an empty string.
            if (this.EdIzm == EdIzm.m) return "м";
            if (this.EdIzm == EdIzm.mm) return "мм";
            if (this.EdIzm == EdIzm.m2) return "м2";
            if (this.EdIzm == EdIzm.ga) return "га";
            if (this.EdIzm == EdIzm.m3) return "м3";
            if (this.EdIzm == EdIzm.kg) return "кг.";
            if (this.EdIzm == EdIzm.tn) return "т.";
            if (this.EdIzm == EdIzm.unit) return "шт.";
            if (this.EdIzm == EdIzm.none) return "";
            return "";
        }
    }

    [Serializable]
    public class CellData
    {
        // формат ячейки
        public Formating frm;
        /// <summary>
        /// описание ячейки которая будет отрисовываться
        /// </summary>
        public FieldData Field;
        // данные которые будут в ячейке отрисованы
        public object value;

        /// <summary>
        /// Formats value by runtime type: int as is, double rounded to Field.Rnd places (3.14159
        /// with Rnd 2 gives "3.14"), string unchanged. Any other type, null included, yields
        /// Field.defval, which needs Field to be non-null.
        /// </summary>
        public string Data()
        {
            if (value is int == true)
                return Convert.ToInt32(value).ToString();
            else if (value is double == true)
                return Math.Round(Convert.ToDouble(value), this.Field.Rnd).ToString();
            else if (value is string == true)
                return (value as string).ToString();
            else
            { // не известно. Пусть будет прочерк    
                return Field.defval;
            }
        }

        /// <summary>
        /// создает данные который потом необходимо отобразить в ячейке
        /// </summary>
        public CellData() { this.frm = new Formating(); }
        /// <summary>
        /// создает данные который потом необходимо отобразить в ячейке
        /// </summary>
        /// <param name="val">данные</param>
        /// <param name="f">описание типа данных</param>
        /// <param name="frmt">Формат вывода данных в ячейку</param>
        public CellData(FieldData f, object val, Formating frmt = null)
        {
            Field = f;
            value = val;
            // A missing format falls back to the default Formating.
            this.frm = frmt == null ? new Formating() : frmt;
        }        

        /// <summary>
        /// Установка формат отображения в ячейке данных 
        /// которые уже вычислены в CellData<<local_class>>      
        /// </summary>
        public void SetFormatData(Cell cell, ref double wMax, ref double hMax)
        {

            // Any failure while writing the cell is swallowed, which can leave the cell partly
            // filled and wMax and hMax unchanged.
            try
            {
                // A new content is appended, but text, color, rotation and height are all written
                // to Contents[0].
                cell.Contents.Add();
                
                cell.Contents[0].TextString = this.Data();
                cell.Contents[0].ContentColor = Color.FromColorIndex(ColorMethod.ByAci,this.frm.color);
                // Vertical text is rotated by PI/2, a quarter turn.
                cell.Contents[0].Rotation =  this.frm.isVertical ? Math.PI / 2.0 : 0;
                double txtSize = 2.5;
                try
                {
                    txtSize = this.frm.htxt;
                }
                catch
                { }
                cell.Contents[0].TextHeight = txtSize;

                cell.Alignment = CellAlignment.MiddleCenter;

                // Width estimate is (characters + 1) × text height; e.g. "123" at height 2.5 gives
                // 10.
                double w = ((double)this.Data().Length + 1.0) * this.frm.htxt;

                if (this.frm.isVertical == true)
                {
                    // Vertical text also feeds the height estimate: characters × half the text
                    // height, so "123" at 2.5 gives 3.75. Its width is still counted below.
                    double w2 = ((double)this.Data().Length) * (this.frm.htxt/2.0);
                    hMax = Math.Max(hMax, w2);
                }
                wMax = Math.Max(wMax, w);
            }
            catch
            {
            }


        }     
    }
}
