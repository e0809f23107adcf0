using obmevel.psm_knl;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Excel = Microsoft.Office.Interop.Excel;
using System.Reflection;
using System.IO;


#if CIVIL_YES
using Autodesk.Civil.ApplicationServices;
using Autodesk.Civil.DatabaseServices;
#endif

using Autodesk.AutoCAD.Colors;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Windows;
using Autodesk.AutoCAD.BoundaryRepresentation;

using obmevel.psm_knl.psm_Kernel;

public static class NetManager
{
    public static int foo()
    {
        return 0;
    }
}

public static class psm_commands_inner
{
    private static string Product_Marka;

    static psm_commands_inner()
    {
        Product_Marka = "ПС Профиль";
    }

    public static void Fill_Execel(List<string> L)
    {
        // Сначала получаем путь к каталогу установки программы
        string dir_work = psm_function_system._sys_GetAppPathWork(true);
        string pasch = dir_work + "\\RESOURCES\\";
        string name = pasch + "psm_tcol.xlsb";
        if (!File.Exists(name))
        {
            MessageBox.Show("Не найден файл шаблона Excel \r\n" + name);
            return;
        }
        try
        {
            Excel.Application excelApp = new Excel.Application();
            excelApp.Visible = true;
            Excel.Workbook excelAppWorkbooks = excelApp.Workbooks.Open(name);
            if (excelAppWorkbooks == null) return;
            Excel.Worksheet sheetProject = (Excel.Worksheet)excelAppWorkbooks.Worksheets[1];
            Excel.Range temp_range = (Excel.Range)sheetProject.Cells["D", Type.Missing];
            temp_range.Insert(Excel.XlInsertShiftDirection.xlShiftToRight, null);
        }
        catch (System.Exception ex)
        {
            MessageBox.Show(ex.Message);
        }
    }

    public static string Info_colodec_for_contructor(psm_Kernel.DataColdec dc, int rnd_I)
    {
        List<psm_Kernel.InfoConn> _list_dia_conn = new List<psm_Kernel.InfoConn>();
        psm_Kernel.psm_connector_nodes.GetDiaConnAll(dc, ref _list_dia_conn, rnd_I);
        // получим информацию с которым будем сравнивать все колодцы
        psm_Kernel.InfoConn _main_out = psm_Kernel.psm_connector_nodes.GetMainTrbInfo(_list_dia_conn);

        double zem = Math.Round(dc.Hzem0.H1.H, rnd_I);

        string[] _otm = new string[8] { zem.ToString().Replace('.', ','), _main_out.otm.ToString().Replace('.', ','), "", "", "", "", "", "" };
        string[] _dia = new string[8] { _main_out.dia.ToString(), "", "", "", "", "", "", "" };

        int _j = 0;
        for (_j = 0; _j < _list_dia_conn.Count; _j++)
        {
            _otm[_j + 2] = _list_dia_conn[_j].otm.ToString().Replace('.', ',');
            _dia[_j + 1] = _list_dia_conn[_j].dia.ToString();
        }
        string text = "" + dc.Col_Number + '\t';
        foreach (string unit in _otm)
            text += unit + '\t';
        foreach (string unit in _dia)
            text += unit + '\t';

        text += dc.Pokrytie;

        return text;
    }

    public static List<string> info_colodec_set_Buffer(bool chDK, bool chMg)
    {
        if (psm_Global.psm_Vars.PrTrasses == null)
        {
            MessageBox.Show("Нет данных трасс для копирования", Product_Marka);
            return null;
        }
        if (psm_Global.psm_Vars.PrTrasses.Count == 0)
        {
            MessageBox.Show("Нет данных трасс для копирования", Product_Marka);
            return null;
        }
        psm_Global.psm_Vars.PrTrasses.GET_DATABASE_COLODEC_ALL();
        var ListDC = psm_Global.psm_Vars.PrTrasses.SELECT_DATABASE_COLODEC("Дождевая канализация", chDK, chMg);
        int rnd_I = 3;
        List<string> ls = new List<string>();
        if (ListDC != null)
            foreach (var dc in ListDC)
            {
                ls.Add(Info_colodec_for_contructor(dc, rnd_I));
            }
        if (ls.Count == 0) return null;
        ls.Sort();
        return ls;
    }
}
