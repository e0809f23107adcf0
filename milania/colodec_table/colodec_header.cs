/*
 * Builds a tree of header nodes for an AutoCAD Table. Each node holds a title cell (Hdata),
 * optional data cells and child nodes, and the tree yields column positions for the layout. The
 * constructor registers each node in a TabShapka's cells list, and Add links a child to its parent
 * and records its position among its siblings. Left, MaxColumn and Level derive a node's starting
 * column, column span and depth from those links. AddData attaches cells to a header, and FillData
 * writes them down one column and sets the column width.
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

using System.Globalization;

namespace colodec_table
{
    /// <summary>
    /// Unit codes rendered as text by FieldData.presentEdIzm.
    /// </summary>
    public enum EdIzm
    {
        m=0,
        mm=1,
        m2=2,
        ga=3,
        m3=4,
        kg=5,
        tn=6,
        unit=7,
        none=8
    }
    [Serializable]
    public class TabHeader
    {
        public bool IsVertical;
        [XmlIgnoreAttribute]
        public double Summ = 0;

        public CellData Hdata=null; 
        public List<CellData> data=null;
        /// <summary>
        /// parent is not serialized. The stored link is parentID, which Add sets to the parent's
        /// ID, so parent must be linked again after loading for Left and Level to work.
        /// </summary>
        [XmlIgnoreAttribute]
        public TabHeader parent=null;
        public List<TabHeader> GrpSubLevel=null;

        [XmlIgnoreAttribute]
        public int LeftIndex = 0;
        public short color = 0;
        public Formating frm =null;
        public String ID;
        public String parentID;
        

        public TabHeader()
        {
        }
        /// <summary>
        /// Needs Hdata to be set; the parameterless constructor leaves it null.
        /// </summary>
        public bool isCellField()
        {
            return Hdata.Field==null ? false : true;
        }
        public string newID()
        {
            return Guid.NewGuid().ToString();
        }
        /// <summary>
        /// An orn of 0 gives a horizontal header and any other value a vertical one. The title
        /// cell's value is Name. The node adds itself to tabl.cells, so it appears in that flat
        /// list even if it is never attached with Add.
        /// </summary>
        public TabHeader(String Name, int orn, TabShapka tabl, String parent_id = "-1", FieldData f = null, Formating frmt = null)
        {
            ID = newID();
            LeftIndex = 0;

            Hdata = new CellData(f, Name, null);
            Hdata.frm = frmt;
            IsVertical = orn==0? false : true;
            parentID = parent_id;
            Hdata.Field = f;
            frm = frmt == null ? new Formating() : frmt;
            tabl.cells.Add(this);
        }
        /// <summary>
        /// LeftIndex is the child count before insertion, so the first child gets 0 and the second
        /// gets 1. Left relies on these positions.
        /// </summary>
        public void Add(ref TabHeader t)
        {
            if (GrpSubLevel == null)
            {
                GrpSubLevel = new List<TabHeader>();
            }

            t.parent = this;
            t.parentID =ID;
            t.LeftIndex = GrpSubLevel.Count;

            this.GrpSubLevel.Add(t);
        }
        /// <summary>
        /// Needs Hdata.Field. If it is null, the exception's message is shown and no cell is added.
        /// SetHeader runs on each call so that getData_Info can read this header's title.
        /// </summary>
        public void AddData(object val, Formating frmd = null)
        {
           try
            {
                if (data == null)
                {
                    data = new List<CellData>();
                }
                Hdata.Field.SetHeader(this); 
                data.Add(new CellData(Hdata.Field, val, frmd));
            }
            catch (Exception ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
            }
        }
        /// <summary>
        /// Cells go into consecutive rows starting at StartInd. A null table cell is skipped but
        /// its row still advances. data must be non-null, and if it is empty the column width is
        /// set to 0.
        /// </summary>
        public void FillData(Table tab, int StartInd, int column)
        {
            int rw = StartInd;
            double Wmax = 0;
            double Hmax = 0;
            foreach (CellData c in data)
            {
                Cell C = null;
                C = tab.Cells[rw, column];

                if (C != null)
                {
                    c.SetFormatData(C, ref Wmax, ref Hmax);
                }

                rw++;
            }

            tab.Columns[column].Width = Wmax;
        }
        /// <summary>
        /// Walks up to the root, adding at each level the spans of the siblings that precede the
        /// current node. Example: a root has children A (two leaves) and B; B's second child gets 1
        /// for B's first child plus 2 for A, which is 3.
        /// </summary>
        public int Left()
        {

            int dLeft = 0;
            TabHeader Great = this;
            TabHeader parentGr = parent;

            while (parentGr != null)
            {
                for (int i = 0; i < Great.LeftIndex; i++)
                {

                    TabHeader t = parentGr.GrpSubLevel[i];

                    int CW = t.MaxColumn();

                    dLeft += CW;
                }
                Great = parentGr;
                parentGr = parentGr.parent;
            }
            return dLeft;
        }
        /// <summary>
        /// The root is level 1, and each ancestor adds 1.
        /// </summary>
        public int Level()
        {
            int slevel = 1;
            TabHeader parentGr = parent;

            while (parentGr != null)
            {
                slevel++;
                parentGr = parentGr.parent;
            }
            return slevel;
        }
        /// <summary>
        /// A leaf spans one column; otherwise the span is the count of leaf descendants. Children
        /// [leaf, node with 3 leaves] give 4.
        /// </summary>
        public int MaxColumn()
        {
            if (GrpSubLevel == null)
                return 1;

            int Wmax = 0;

            foreach (TabHeader t in GrpSubLevel)
            {
                t.CountColumn(ref Wmax);
            }

            return Wmax;
        }
        public void CountColumn(ref int Wmax)
        {
            if (GrpSubLevel != null)
            {
                foreach (TabHeader t in GrpSubLevel)
                {
                    t.CountColumn(ref Wmax);
                }
            }
            else
            {
                Wmax = Wmax + 1;
            }
        }
        /// <summary>
        /// Both ',' and '.' become the current culture's decimal separator, so "1.5" and "1,5"
        /// parse alike.
        /// </summary>
        public string StdNum(string s)
        {
            System.Globalization.CultureInfo ci = CultureInfo.CurrentCulture;
            string s1 = ci.NumberFormat.NumberDecimalSeparator;

            s = s.Trim().Replace(",", s1).Replace(".", s1);
            return s;
        }
        /// <summary>
        /// Text that does not parse, such as "-", counts as 0.
        /// </summary>
        public double SetDouble(string s)
        {
            double id = 0;
            if (double.TryParse(StdNum(s.Trim()), out id))
            {
                return id;
            }
            return 0;
        }
        /// <summary>
        /// Adds the parsed values of every data cell; data must be non-null.
        /// </summary>
        public double summ()
        {
            double sm = 0;
            foreach(CellData c in data)
            {
                sm += SetDouble(c.Data());
            }
            return sm;
        }

        /// <summary>
        /// Allows 0.3 per character of the longest text: 10 characters give 3.0.
        /// </summary>
        public double ColW()
        {
            double sm = 0;
            foreach(CellData c in data)
            {
                sm =Math.Max(sm, c.Data().Length * 0.3);
            }
            return sm;
        }
    }
}
