/*
 * Builds and draws a multi-level AutoCAD table header for a well schedule and fills it with one
 * data row per well. A TabShapka keeps its headers both as a tree under root and as the flat cells
 * list linked by parentID. SetSize must run after the tree is complete, because CraeteTable sizes
 * the table from Rows and Cols, merges header cells by walking the tree from root, and then
 * appends the data rows. mgdTabs owns the list of header templates and writes it as XML. It builds
 * the default template in MOSVODOSTOK, where EditDynamicCell adds one column per distinct material
 * grade found in the wells.
 */
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Geometry;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Kernel;
using Microsoft.Office.Interop.Excel;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace colodec_table
{
    [Serializable]
    public enum EdIzm { m, mm, m2, ga, m3, kg, tn, unit, none }

    [Serializable]
    public class TabShapka
    {
        /// <summary>
        /// Top header of the tree; CellUnion starts merging from its children, and MOSVODOSTOK
        /// attaches every top-level column group to it.
        /// </summary>
        public TabHeader root;
        /// <summary>
        /// Number of header rows, the deepest Level found over cells; the data rows start at this
        /// row index.
        /// </summary>
        public int Rows;
        /// <summary>
        /// Total column count, accumulated by CountColumn over the headers that have no parent.
        /// </summary>
        public int Cols;
        /// <summary>
        /// Flat list of headers; loadTree matches parentID against ID here, and the field headers
        /// that receive data are picked from it by isCellField.
        /// </summary>
        public List<TabHeader> cells;
        /// <summary>
        /// Leaves cells null; XmlSerializer needs a public parameterless constructor to read saved
        /// templates back.
        /// </summary>
        public TabShapka() { }
        /// <summary>
        /// Reports whether any field header's field name contains NameParam as a substring, so a
        /// short key matches every longer name that contains it.
        /// </summary>
        public bool isExistField(string NameParam)
        {
            List<TabHeader> fs = cells.FindAll((TabHeader x) => x.isCellField());
            TabHeader fd = fs.Find(x => x.Hdata.Field.Name.IndexOf(NameParam) != -1);
            return fd == null ? false : true;
        }
        public void loadTree(TreeView tree, TreeNode tvi)
        {
            // With no parent node, the search starts at headers whose parentID is "-1". Otherwise
            // the ID comes from the first header whose display text equals the node text, so First
            // throws when none matches, and equal texts such as the "1" to "3" subcolumns resolve
            // to the first one.
            string idCur = tvi == null ? "-1" : cells.First((TabHeader x) => x.Hdata.Data() == tvi.Text).ID;
            foreach (TabHeader tabHeader in cells.Where((TabHeader x) => x.parentID == idCur))
            {
                TreeNode tabView = new TreeNode()
                {
                    Text = tabHeader.Hdata.Data()
                };
                // Each child goes under the given node, or at the top level, and is then filled
                // recursively, so the subtree is built depth-first.
                TreeNodeCollection nodes = tvi == null ? tree.Nodes : tvi.Nodes;
                nodes.Add(tabView);
                this.loadTree(tree, tabView);
            }
        }
        /// <summary>
        /// Lifts the children of the first top node to the top level and then drops that node; the
        /// tree must hold at least one node.
        /// </summary>
        public void ReloadFromRoot(TreeView tv)
        {
            foreach (TreeNode node in tv.Nodes[0].Nodes)
            {
                // A clone is added because a node still held by its old parent cannot be placed in
                // a second collection.
                tv.Nodes.Add(node.Clone() as TreeNode);
            }
            tv.Nodes[0].Remove();
        }
        /// <summary>
        /// Starts an empty header list with a root labelled Header and parentID "-1".
        /// </summary>
        public TabShapka(string Header)
        {
            this.cells = new List<TabHeader>();
            this.root = new TabHeader(Header, 0, this, "-1", null, null);
        }
        /// <summary>
        /// Rows grows to the deepest header level, and Cols receives each parentless header's
        /// column count through the ref argument; neither is reset here, so both build on whatever
        /// values they hold when called.
        /// </summary>
        public void SetSize()
        {
            foreach (TabHeader tabHeader in this.cells)
            {
                this.Rows = Math.Max(this.Rows, tabHeader.Level());
                if (tabHeader.parent == null)
                {
                    tabHeader.CountColumn(ref this.Cols);
                }
            }
        }
        /// <summary>
        /// Recursively merges each header's cells and formats them: one-column headers span down to
        /// the last header row, and wider ones span across their columns in their own row.
        /// </summary>
        public void CellUnion(Table tab, TabHeader CurrRoot)
        {
            if (CurrRoot.GrpSubLevel == null)
            {
                return;
            }
            // Index of the last header row; with Rows = 3 it is 2.
            int num = this.Rows - 1;
            // One height slot per header row, with -1 meaning unset; SetFormatData receives the
            // slot of the row it formats by ref, so header levels must stay within 20.
            double[] numArray = new double[20];
            double dd = -1.0;
            for (int i = 0; i < numArray.Length; i++)
            {
                numArray[i] = -1.0;
            }
            foreach (TabHeader grpSubLevel in CurrRoot.GrpSubLevel)
            {
                int num1 = grpSubLevel.Level() - 1;
                int num2 = grpSubLevel.Left();
                int num3 = grpSubLevel.MaxColumn();
                // Example with Rows = 3: a leaf at level 1 in column 4 is merged over rows 0 to 2
                // of that column, and a level-1 group at column 5 that is three columns wide is
                // merged over row 0, columns 5 to 7.
                if (num3 <= 1)
                {
                    // A leaf already on the last header row needs no merge.
                    if (num - num1 > 0)
                    {
                        tab.MergeCells(CellRange.Create(tab, num1, num2, num, num2));
                    }
                }
                else
                {
                    tab.MergeCells(CellRange.Create(tab, num1, num2, num1, num2 + num3 - 1));
                }
                Cell c = null;
                // The formatted cell is the top-left cell of the merged range.
                c = tab.Cells[num1, num2];
                grpSubLevel.Hdata.SetFormatData(c, ref numArray[num1], ref dd);
                this.CellUnion(tab, grpSubLevel);
            }
            try
            {
                // Heights are applied only from row 3 onward, and any exception while setting them
                // is swallowed so that table building goes on.
                for (int j = 3; j < numArray.Length; j++)
                {
                    if (numArray[j] != -1.0)
                    {
                        tab.Rows[j].Height = numArray[j];
                    }
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Adds one subheader under Parent for each distinct Marka among the materials of all
        /// wells. Grupa 1 takes items passing isBodyKamera, 2 takes those passing isGorlRing and 3
        /// takes those passing isOUE; any other value adds nothing. Each new header shows the grade
        /// text and uses Fld and frmt.
        /// </summary>
        public void EditDynamicCell(List<DataColdec> cols, FieldData Fld, int Grupa, TabHeader Parent, Formating frmt)
        {
            if (cols == null)
            {
                return;
            }
            // The set drops repeats, so a grade used in many wells gives a single column.
            HashSet<string> strs = new HashSet<string>();
            foreach (DataColdec dataColdec in cols)
            {
                foreach (Colodec_Izdelie materiala in dataColdec.Materials)
                {
                    if (Grupa == 1 && materiala.isBodyKamera())
                    {
                        strs.Add(materiala.Marka);
                    }
                    if (Grupa == 2 && materiala.isGorlRing())
                    {
                        strs.Add(materiala.Marka);
                    }
                    if (Grupa != 3 || !materiala.isOUE())
                    {
                        continue;
                    }
                    strs.Add(materiala.Marka);
                }
            }
            foreach (string str in strs)
            {
                TabHeader tabHeader = new TabHeader(str, 0, this, Parent.ID, Fld, frmt);
                Parent.Add(ref tabHeader);
            }
        }
        /// <summary>
        /// Returns null when cols is null. Otherwise it sizes the table to the header, merges the
        /// header cells and feeds every field header once per well in the order of cols. It then
        /// places the table at pnt and writes the values below the header.
        /// </summary>
        public Table CraeteTable(List<DataColdec> cols, Point3d pnt)
        {
            if (cols == null)
            {
                return null;
            }
            Table table = new Table();
            table.SetSize(this.Rows, this.Cols);
            this.CellUnion(table, this.root);
            List<TabHeader> tabHeaders = this.cells.FindAll((TabHeader x) => x.isCellField());
            if (cols != null)
            {
                foreach (DataColdec col in cols)
                {
                    foreach (TabHeader tabHeader in tabHeaders)
                    {
                        // getData_Info takes this header's field value from the current well.
                        tabHeader.AddData(tabHeader.Hdata.Field.getData_Info(col), null);
                    }
                }
            }
            table.Position = pnt;
            this.FillData(table);
            return table;
        }
        /// <summary>
        /// Grows the table by as many rows as the first data-bearing header holds values, then
        /// writes each header's values in its own column from row Rows down. Example: Rows = 3 and
        /// 10 values give 13 rows, with data in rows 3 to 12.
        /// </summary>
        public void FillData(Table tab)
        {
            List<TabHeader> tabHeaders = this.cells.FindAll((TabHeader x) => x.data != null);
            if (tabHeaders == null)
            {
                return;
            }
            if (tabHeaders.Count == 0)
            {
                return;
            }
            tab.SetSize(tab.Rows.Count + tabHeaders[0].data.Count, tab.Columns.Count);
            int rows = this.Rows;
            foreach (TabHeader tabHeader in tabHeaders)
            {
                tabHeader.FillData(tab, rows, tabHeader.Left());
            }
        }
    }
    /// <summary>
    /// Holds the saved header templates and the field catalogue they are built from; only Tabs goes
    /// into the XML, because ActiveShap and stdf are excluded.
    /// </summary>
    [Serializable]
    public class mgdTabs
    {
        [System.Xml.Serialization.XmlIgnore]
        public TabShapka ActiveShap;
        public List<TabShapka> Tabs;
        [System.Xml.Serialization.XmlIgnore]
        public List<FieldData> stdf;
        /// <summary>
        /// The catalogue is filled first because MOSVODOSTOK looks fields up in it. When load
        /// reports false, Tabs becomes a list holding one freshly built default template, which is
        /// written to disk at once.
        /// </summary>
        public mgdTabs()
        {
            this.stdf = StaticBase.CreateClassIzms();
            if (!this.load() && this.MOSVODOSTOK(null) != null)
            {
                this.Tabs = new List<TabShapka>();
                this.Tabs.Add(this.MOSVODOSTOK(null));
                this.save();
            }
        }
        /// <summary>
        /// Path of the template file psm_tk.xml in the RESOURCES folder under the path from
        /// sys_GetAppPathWork(true).
        /// </summary>
        public string fileBase()
        {
            return obmevel.psm_knl.psm_function_system.sys_GetAppPathWork(true)+"\\RESOURCES\\"+"\\psm_tk.xml";
        }
        /// <summary>
        /// Creates or overwrites the template file with Tabs serialized as UTF-16 XML.
        /// </summary>
        public void save()
        {
            System.Xml.Serialization.XmlSerializer xmlSerializer = new System.Xml.Serialization.XmlSerializer(typeof(List<TabShapka>));
            System.IO.Stream fileStream = new System.IO.FileStream(this.fileBase(), System.IO.FileMode.Create);
            System.Xml.XmlWriter xmlTextWriter = new System.Xml.XmlTextWriter(fileStream, Encoding.Unicode);
            xmlSerializer.Serialize(xmlTextWriter, this.Tabs);
            xmlTextWriter.Close();
        }
        /// <summary>
        /// Returns true only when the template file exists and Tabs is already set.
        /// </summary>
        public bool load()
        {
            if (!System.IO.File.Exists(this.fileBase()))
            {
                return false;
            }
            if (this.Tabs == null)
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// Scans catalogue groups in order, skipping those without variants, and returns the first
        /// variant whose Name contains name as a substring. It returns null when none does, and
        /// MOSVODOSTOK then builds that header without a field.
        /// </summary>
        public FieldData FindField(string name)
        {
            FieldData field;
            foreach (FieldData field1 in this.stdf)
            {
                if (field1.Variants == null)
                {
                    continue;
                }
                field = (
                    from x in field1.Variants
                    where x.Name.IndexOf(name) != -1
                    select x).FirstOrDefault();
                if (field == null)
                {
                    continue;
                }
                return field;
            }
            return null;
        }
        /// <summary>
        /// Builds the standard well schedule header tree. With cols null, the grade columns under
        /// the chamber, neck-ring and support-element groups are left empty. maxConnect is the
        /// number of side connections of the busiest well: the side-connection groups get that
        /// many columns, one to three.
        /// </summary>
        public TabShapka MOSVODOSTOK(List<DataColdec> cols = null, int maxConnect = 3)
        {
            TabShapka shapka = new TabShapka("Мосводосток");
            // The well number column takes the first variant of the first catalogue group
            // directly, so the catalogue and that group must not be empty.
            TabHeader tabHeader = new TabHeader("№ колодца", 0, shapka, "-1", this.stdf[0].Variants[0], null);
            TabHeader tabHeader1 = new TabHeader("Отметки, м", 0, shapka, "-1", null, null);
            TabHeader tabHeader2 = new TabHeader("Планировки", 0, shapka, tabHeader1.ID, this.FindField("6.2"), null);
            TabHeader tabHeader3 = new TabHeader("Низа перекрытия", 0, shapka, tabHeader1.ID, this.FindField("6.5"), null);
            TabHeader tabHeader4 = new TabHeader("Заложения колодца", 0, shapka, tabHeader1.ID, this.FindField("6.6"), null);
            TabHeader tabHeader5 = new TabHeader("Лотка трубы", 0, shapka, tabHeader1.ID, this.FindField("6.3"), null);
            TabHeader tabHeader6 = new TabHeader("лотка присоед.", 0, shapka, tabHeader1.ID, null, null);
            FieldData fieldData = this.FindField("6.4");
            // All three connection subcolumns are built, but only as many as maxConnect allows are
            // attached; the first is always attached, so a maxConnect of 1 or less gives one
            // column.
            TabHeader lotkatrub3 = new TabHeader("1", 0, shapka, tabHeader6.ID, fieldData, null);
            TabHeader lotkatrub2 = new TabHeader("2", 0, shapka, tabHeader6.ID, fieldData, null);
            TabHeader lotkatrub1 = new TabHeader("3", 0, shapka, tabHeader6.ID, fieldData, null);
            tabHeader6.Add(ref lotkatrub3);
            if (maxConnect > 1) tabHeader6.Add(ref lotkatrub2);
            if (maxConnect > 2) tabHeader6.Add(ref lotkatrub1);
            tabHeader1.Add(ref tabHeader2);
            tabHeader1.Add(ref tabHeader3);
            tabHeader1.Add(ref tabHeader4);
            tabHeader1.Add(ref tabHeader5);
            tabHeader1.Add(ref tabHeader6);
            TabHeader tabHeader7 = new TabHeader("Диаметры, мм", 0, shapka, "-1", null, null);
            TabHeader tabHeader8 = new TabHeader("осн. трубы", 0, shapka, tabHeader7.ID, this.FindField("5.2"), null);
            FieldData fieldData1 = this.FindField("5.3");
            TabHeader trubaPril = new TabHeader("1", 0, shapka, tabHeader7.ID, fieldData1, null);
            TabHeader trubaPril2 = new TabHeader("2", 0, shapka, tabHeader7.ID, fieldData1, null);
            TabHeader trubaPril3 = new TabHeader("3", 0, shapka, tabHeader7.ID, fieldData1, null);
            tabHeader7.Add(ref tabHeader8);
            tabHeader7.Add(ref trubaPril);
            if (maxConnect > 1) tabHeader7.Add(ref trubaPril2);
            if (maxConnect > 2) tabHeader7.Add(ref trubaPril3);
            Formating hvisors = new Formating(7, true, 2.5);
            TabHeader wdh1 = new TabHeader("Н колодца по профилю, м", 0, shapka, "-1", this.FindField("6.8"), hvisors);
            TabHeader wdh = new TabHeader("Н заложения колодца, м", 0, shapka, "-1", this.FindField("6.7"), hvisors);
            FieldData fieldData2 = this.FindField("6.9");
            TabHeader tabHeader9 = new TabHeader("Н перепада, м", 0, shapka, "-1", null, null);
            TabHeader hperepada = new TabHeader("Н1", 0, shapka, tabHeader9.ID, fieldData2, null);
            TabHeader hperepada2 = new TabHeader("Н2", 0, shapka, tabHeader9.ID, fieldData2, null);
            TabHeader hperepada3 = new TabHeader("Н3", 0, shapka, tabHeader9.ID, fieldData2, null);
            tabHeader9.Add(ref hperepada);
            if (maxConnect > 1) tabHeader9.Add(ref hperepada2);
            if (maxConnect > 2) tabHeader9.Add(ref hperepada3);
            FieldData fieldData3 = this.FindField("2.1");
            FieldData fieldData4 = this.FindField("2.2");
            FieldData fieldData5 = this.FindField("5.1");
            FieldData fieldData6 = this.FindField("5.7");
            TabHeader rabochKamera = new TabHeader("Рабочая камера", 0, shapka, "-1", null, null);
            TabHeader dKamera = new TabHeader("Д, мм", 0, shapka, rabochKamera.ID, fieldData5, null);
            TabHeader hKamera = new TabHeader("H, мм", 0, shapka, rabochKamera.ID, fieldData6, null);
            rabochKamera.Add(ref dKamera);
            rabochKamera.Add(ref hKamera);
            // Grade columns follow the fixed D and H subcolumns of the chamber group; with cols
            // null, none are added.
            shapka.EditDynamicCell(cols, fieldData3, 1, rabochKamera, hvisors);
            FieldData fieldData7 = this.FindField("5.9");
            TabHeader uria = new TabHeader("H горловины, мм", 0, shapka, "-1", fieldData7, hvisors);
            TabHeader tabHeader10 = new TabHeader("Кольца горловины", 0, shapka, "-1", null, null);
            TabHeader ring_skoba = new TabHeader("Скобы, шт.", 0, shapka, tabHeader10.ID, fieldData3, hvisors);
            tabHeader10.Add(ref ring_skoba);
            // Ring grade columns follow the bracket count column.
            shapka.EditDynamicCell(cols, fieldData3, 2, tabHeader10, hvisors);
            TabHeader tabHeader12 = new TabHeader("Опорно-укрывные элементы", 0, shapka, "-1", null, null);
            shapka.EditDynamicCell(cols, fieldData3, 3, tabHeader12, hvisors);
            TabHeader tabHeader14 = new TabHeader("Обетонирование", 0, shapka, "-1", this.FindField("1.3"), hvisors);
            TabHeader tabHeader15 = new TabHeader("Тип основания", 0, shapka, "-1", this.FindField("1.4"), hvisors);
            TabHeader tabHeader16 = new TabHeader("Место установки люка", 0, shapka, "-1", this.FindField("1.5"), hvisors);
            shapka.root.Add(ref tabHeader);
            shapka.root.Add(ref tabHeader1);
            shapka.root.Add(ref tabHeader7);
            shapka.root.Add(ref wdh1);
            shapka.root.Add(ref wdh);
            shapka.root.Add(ref tabHeader9);
            shapka.root.Add(ref rabochKamera);
            shapka.root.Add(ref uria);
            shapka.root.Add(ref tabHeader10);
            shapka.root.Add(ref tabHeader12);
            shapka.root.Add(ref tabHeader14);
            shapka.root.Add(ref tabHeader15);
            shapka.root.Add(ref tabHeader16);
            // Sizes are computed last, once every header is attached.
            shapka.SetSize();
            return shapka;
        }
    }
}
