/*
 * Draws an earthwork cartogram into the active AutoCAD drawing from a grid of Figura cells. The
 * constructor imports block definitions from a resource drawing and stores the cell size. figuras
 * is not set by the constructor, so it must be assigned before acadReport runs. acadReport writes
 * rounded volume and area texts for each cell and adds each cell's polylines. It then inserts one
 * attributed picket block per distinct 2D node and ends with a table of fill and cut totals, one
 * column per first-index row of the grid.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using obmevel.psm_knl;
using milania;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using piket = obmevel.psm_knl.psm_Kernel.piket;

namespace cartogramma_Earth_AutoCAD
{
    public class Cartogramma
    {
        /// <summary>
        /// Grid of cells: the first dimension gives the table's value columns and the second is
        /// summed within each column; acadReport also reads figuras[0, 0].pos, so the grid must
        /// hold at least one cell.
        /// </summary>
        public Figura[,] figuras;
        /// <summary>
        /// Cell size in drawing units; it sets the width of each value column and, divided by 5,
        /// the two narrow label columns, and half of it offsets the table downward.
        /// </summary>
        public double Size;
        public Polyline zastr;
        /// <summary>
        /// Imports blocks from psm_res.dwg under RESOURCES in the application's work path into the
        /// active database, so the block named in INSERT_CARTOGRAMMA_PIKET can be found by name;
        /// size defaults to 20.
        /// </summary>
        public Cartogramma(Polyline pl, double size = 20)
        {
            string filepath = obmevel.psm_knl.psm_function_system.sys_GetAppPathWork(true) + @"\RESOURCES\psm_res.dwg";
            Document doc;
            Database db;
            doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            db = doc.Database;
            milevo.acad_Func.ImportBlocksFromFile_C(db, filepath);
            Size = size;
            zastr = pl;
        }
        ~Cartogramma() { }
        /// <summary>
        /// Inserts the picket block at the picket's x and y with z forced to 0, rotated by -rot.
        /// acadReport passes -Ang, so the block ends up turned by Ang. The added entity is then
        /// read back by its id so its attributes can be filled.
        /// </summary>
        public void INSERT_CARTOGRAMMA_PIKET(piket ph, double rot)
        {

            ObjectId blkId;
            blkId = new ObjectId();
            milevo.acad_Func.acadnet_Blocks_AddByName_("psm_kartogramma_piket", ref blkId, false);
            BlockReference br1 = new BlockReference(new Point3d(ph.x, ph.y, 0), blkId);
            br1.Rotation = -rot;
            ObjectId Id1 = milevo.acad_Func.add_Ent(br1);
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            Database db = doc.Database;
            Entity ent = null;
            milevo.acad_Func.get_obj_ByID(Id1, doc, ref ent);
            acadnet_primitive_SetAttributeText(ent as BlockReference, ph, blkId);

        }
        /// <summary>
        /// Opens the reference for write and walks its block definition, using the dynamic
        /// definition when the block is dynamic. It creates one attribute reference for each of the
        /// tags ОТМ_ПЛАН (H2), ОТМ_СУЩ (H1) and РАЗН_ОТМ (sDH). Definitions with other tags get
        /// nothing. Each call appends new references and does not update existing ones.
        /// </summary>
        public void acadnet_primitive_SetAttributeText(BlockReference blkRef, piket ph, ObjectId blkId)
        {
            Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument; Database db = doc.Database;
            // The document lock and a single transaction cover all writes, and nothing is saved
            // unless Commit at the end is reached.
            using (DocumentLock lockDoc = doc.LockDocument())
            {
                using (Transaction tr = db.TransactionManager.StartTransaction())
                {
                    BlockReference br = (BlockReference)tr.GetObject(blkRef.ObjectId, OpenMode.ForWrite);
                    BlockTableRecord blockTable;
                    if (br.IsDynamicBlock)
                    {
                        blockTable = (BlockTableRecord)tr.GetObject(br.DynamicBlockTableRecord, OpenMode.ForWrite);
                    }
                    else
                    {
                        blockTable = (BlockTableRecord)tr.GetObject(br.BlockTableRecord, OpenMode.ForWrite);
                    }

                    foreach (ObjectId id in blockTable)
                    {
                        Entity ent = (Entity)tr.GetObject(id, OpenMode.ForWrite);
                        if (ent is AttributeDefinition)
                        {
                            AttributeDefinition attDef = ent as AttributeDefinition;
                            string txt = "";
                            if (attDef.Tag == "ОТМ_ПЛАН")
                            {
                                // Replace turns every period in the formatted elevation into a
                                // comma, so the attribute shows a comma decimal whatever the
                                // culture.
                                txt = ph.H2.FH(false, "#.00").Replace(".", ",");
                            }
                            if (attDef.Tag == "ОТМ_СУЩ") { txt = ph.H1.FH(false, "#.00").Replace(".", ","); }
                            if (attDef.Tag == "РАЗН_ОТМ")
                            {
                                txt = ph.sDH().Replace(".", ",");
                            }
                            // An empty txt means the tag matched none of the three names, so no
                            // attribute reference is created for this definition.
                            if (txt != "")
                            {
                                AttributeReference attRef = new AttributeReference();
                                attRef.Visible = true;
                                // SetAttributeFromBlock copies the definition's properties through
                                // the reference's block transform before the text is set.
                                attRef.SetAttributeFromBlock(attDef, br.BlockTransform);
                                attRef.TextString = txt;
                                attRef.Position = attDef.Position;
                                br.AttributeCollection.AppendAttribute(attRef);
                                tr.AddNewlyCreatedDBObject(attRef, true);
                            }
                        }
                    }

                    tr.Commit();
                }
            }
        }
        /// <summary>
        /// Ang and basePnt rotate every text and marker line about basePnt, so the cartogram can
        /// follow a rotated grid.
        /// </summary>
        public void acadReport(double Ang, Point3d basePnt)
        {
            List<piket> all = new List<piket>();
            int vcount = figuras.GetLength(0);
            int hcount = figuras.GetLength(1);
            for (int i = 0; i < vcount; i++)
                for (int s = 0; s < hcount; s++)
                {
                    Figura f = figuras[i, s];
                    // Values are rounded to two decimals first, so a volume such as 0.004 becomes
                    // 0 and gets neither a text nor a marker line.
                    double v = Math.Round(f.Volume(),2);
                    double a = Math.Round(f.AREA(),2);
                    if (v != 0)
                    {
                        // The volume text goes at Centr(1.75), and a 6-unit line from x-3 to x+3
                        // is drawn through Centr(0) and rotated about basePnt by Ang.
                        milevo.acad_Func.Add_Text(f.Centr(1.75), v.ToString(), 1.25, "0", 7, TextHorizontalMode.TextMid, Ang, basePnt);
                        Line l = new Line();
                        l.StartPoint = new Point3d(f.Centr(0).x - 3, f.Centr(0).y, 0);
                        l.EndPoint = new Point3d(f.Centr(0).x + 3, f.Centr(0).y, 0);
                        l.TransformBy(Matrix3d.Rotation(Ang, Vector3d.ZAxis, basePnt));
                        milevo.acad_Func.add_Ent(l);
                    }
                    if (a != 0)
                        milevo.acad_Func.Add_Text(f.Centr(-2), a.ToString(), 1.25, "0", 7, TextHorizontalMode.TextCenter, Ang, basePnt);

                    foreach (piket p in f.nodes)
                    {
                        // Neighbouring cells share corner nodes, so each node is compared in 2D
                        // against the pickets already collected and only the first copy is kept.
                        // The search is linear, so cost grows with the square of the node count.
                        var finded = all.Find((x) => { return x.PntEqual2D(p); });
                        if (finded == null) all.Add(p);
                    }
                    foreach (Polyline pl in f.pls)
                    {
                        milevo.acad_Func.add_Ent(pl);
                    }

                }
            foreach (piket p in all)
            {
                // A failure on one picket is shown in a message box and the loop goes on with the
                // rest.
                try
                {
                    INSERT_CARTOGRAMMA_PIKET(p, -Ang);
                }
                catch (Exception E) { MessageBox.Show(E.Message); }
            }
            // For each first-index row i, vals gets the sum of positive rounded volumes (fill) and
            // vals2 the sum of negative ones (cut); for example 3.2, -1.5 and 0.4 give 3.6 and
            // -1.5.
            List<double> vals = new List<double>();
            List<double> vals2 = new List<double>();
            for (int i = 0; i < vcount; i++)
            {
                double csum1 = 0;
                double csum2 = 0;
                for (int s = 0; s < hcount; s++)
                {
                    double v = Math.Round(figuras[i, s].Volume(), 2);
                    if (v > 0)
                        csum1 += v;
                    else csum2 += v;
                }
                vals.Add(csum1);
                vals2.Add(csum2);
            }
            Table t = new Table();
            // The table sits left of the first cell by 20 plus Size/5 and lower by Size/2.
            t.Position = new Point3d(figuras[0, 0].pos.X - 20 - Size / 5, figuras[0, 0].pos.Y - Size / 2, 0);
            // The table has 3 rows and vcount+4 columns. Column 0 holds the rotated label and
            // column 1 the fill and cut labels. Columns 2 to vcount+1 hold the row sums, column
            // vcount+2 the total label and the last column the grand totals. With vcount 5 that is
            // 9 columns, with column = 7 and the totals in column 8. Row 0 gets no text.
            t.SetSize(3, vcount + 4);
            int column = t.Columns.Count - 2;
            // Rows 1 and 2 are merged in column 0 and in the total-label column so each vertical
            // label spans both value rows.
            t.MergeCells(CellRange.Create(t, 1, 0, 2, 0));
            t.MergeCells(CellRange.Create(t, 1, column, 2, column));
            SetCellTabText(t, "Итого, м3", Math.PI / 2, 1, 0, 1.25);
            SetCellTabText(t, "Насыпь(+)", 0, 1, 1, 1.25);
            SetCellTabText(t, "Выемка(-)", 0, 2, 1, 1.25);
            SetCellTabText(t, "Всего, м3", Math.PI / 2, 1, column, 1.25);
            t.Columns[0].Width = Size / 5;
            t.Columns[1].Width = 20;
            t.Columns[column].Width = Size / 5;
            t.Rows[1].Height = 3.5;
            t.Rows[2].Height = 3.5;
            for (int col = 0; col < vals.Count; col++)
            {
                t.Columns[col + 2].Width = Size;
                // A "+" is prefixed to fill values, while cut values keep their own minus sign.
                SetCellTabText(t, "+" + Math.Round(vals[col],2), 0, 1, col + 2, 1.25);
                SetCellTabText(t, Math.Round(vals2[col], 2).ToString(), 0, 2, col + 2, 1.25);
            }
            t.Columns[column + 1].Width = Size;
            double sum1=0;
            double sum2=0;
            foreach (double d in vals)
            {
                sum1 += d;
            }
            foreach (double d in vals2)
            {
                sum2 += d;
            }
            // The grand totals add the row sums of already rounded volumes and are printed with
            // ToString without a further Math.Round, unlike the row cells.
            SetCellTabText(t, "+"+sum1.ToString(), 0, 1, column + 1, 1.25);
            SetCellTabText(t, sum2.ToString(), 0, 2, column + 1, 1.25);
            milevo.acad_Func.add_Ent(t);
            t.Dispose();
        }
        /// <summary>
        /// Adds a content item to cell (r, c) and writes to content index 0, which is the new item
        /// when the cell was empty. a is the text rotation in radians, with PI/2 used for the
        /// vertical labels. color is an ACI index and defaults to 7.
        /// </summary>
        public static void SetCellTabText(Table t, string txt, double a, int r, int c,double htxt,short color=7)
        {
            CellContentsCollection n = t.Cells[r, c].Contents;
            n.Add();
            n[0].TextString = txt;
            n[0].ContentColor = Autodesk.AutoCAD.Colors.Color.FromColorIndex(Autodesk.AutoCAD.Colors.ColorMethod.ByAci, color);
            n[0].Rotation = a;
            n[0].TextHeight = htxt;
            t.Cells[r, c].Alignment = CellAlignment.MiddleCenter;
        }
    }
}
