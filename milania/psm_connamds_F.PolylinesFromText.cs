using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using milevo;

public partial class psm_connamds_F
{
    /// <summary>
    /// One closed rectangle per line "name X Y width height" (the name column only when startInd
    /// is 1), centred on X, Y, with its name in the middle.
    /// </summary>
    public List<Entity> CreateRectFromText(string text, int startInd)
    {
        List<Entity> ents = new List<Entity>();
        foreach (string line in text.Split('\n'))
        {
            string[] c = DelAllSpace(line.Trim()).Split(' ');
            double x, y, w, h;
            if (c.Length < startInd + 4 || !double.TryParse(c[startInd], out x) || !double.TryParse(c[startInd + 1], out y)
                || !double.TryParse(c[startInd + 2], out w) || !double.TryParse(c[startInd + 3], out h)) continue;
            Polyline pl = new Polyline();
            pl.AddVertexAt(0, new Point2d(x - w / 2, y - h / 2), 0, 0, 0);
            pl.AddVertexAt(1, new Point2d(x + w / 2, y - h / 2), 0, 0, 0);
            pl.AddVertexAt(2, new Point2d(x + w / 2, y + h / 2), 0, 0, 0);
            pl.AddVertexAt(3, new Point2d(x - w / 2, y + h / 2), 0, 0, 0);
            pl.Closed = true;
            ents.Add(pl);
            if (startInd > 0)
            {
                DBText t = new DBText();
                t.SetDatabaseDefaults();
                t.TextString = c[0];
                t.Position = new Point3d(x, y, 0);
                ents.Add(t);
            }
        }
        return ents;
    }

    /// <summary>
    /// Contours of a land register extract. Only the text after a line holding keyUnique or
    /// keyUnique2 counts; there each column numbering line keyColId starts a contour, the heading
    /// line namesCol is passed over and every row "point X Y" adds a vertex at (Y, X), as X runs
    /// north. Contours go on layer ("" keeps the current one).
    /// </summary>
    public void CreatePL_from_text(string text, string keyColId, string namesCol, string keyUnique, string keyUnique2, string layer)
    {
        List<Entity> ents = new List<Entity>();
        Polyline pl = null;
        bool inExtract = false;
        foreach (string raw in text.Split('\n'))
        {
            string line = DelAllSpace(raw.Trim()).ToUpper();
            if (line.Contains(keyUnique) || line.Contains(keyUnique2)) { inExtract = true; continue; }
            if (!inExtract || line == namesCol.ToUpper()) continue;
            if (line == keyColId)
            {
                if (pl != null && pl.NumberOfVertices > 1) ents.Add(pl);
                pl = new Polyline();
                continue;
            }
            string[] c = line.Split(' ');
            double x, y;
            if (pl == null || c.Length < 3 || !double.TryParse(c[1].Replace(',', '.'), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out x)
                || !double.TryParse(c[2].Replace(',', '.'), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out y)) continue;
            pl.AddVertexAt(pl.NumberOfVertices, new Point2d(y, x), 0, 0, 0);
        }
        if (pl != null && pl.NumberOfVertices > 1) ents.Add(pl);
        if (ents.Count == 0) { MessageBox.Show("Нет координат в тексте"); return; }
        if (layer == "") acad_Func.add_Ents(ents); else acad_Func.add_Ents(ents, layer);
    }

    /// <summary>
    /// A polyline through the points of a chosen text file, one "X Y" per line (after an optional
    /// point name); with xy false the two columns are read as Y X.
    /// </summary>
    public void acad_comm_import_textfile_coord(bool xy)
    {
        OpenFileDialog ofd = new OpenFileDialog();
        if (ofd.ShowDialog() != DialogResult.OK) return;
        Polyline pl = new Polyline();
        foreach (string line in System.IO.File.ReadAllLines(ofd.FileName))
        {
            List<double> nums = new List<double>();
            foreach (string s in DelAllSpace(line.Trim()).Split(' '))
            {
                double v;
                if (double.TryParse(s.Replace(',', '.'), System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out v)) nums.Add(v);
            }
            if (nums.Count < 2) continue;
            int i = nums.Count >= 3 ? 1 : 0;
            pl.AddVertexAt(pl.NumberOfVertices, xy ? new Point2d(nums[i], nums[i + 1]) : new Point2d(nums[i + 1], nums[i]), 0, 0, 0);
        }
        if (pl.NumberOfVertices > 1) acad_Func.add_Ent(pl);
    }
}
