/*
 * Holds a network data model and a parser for one tab-separated record. Net_Planshet holds nodes,
 * and each Net_Node keeps a list of connected Net_Line objects; both share Net_Obj's number,
 * section, material and two descrH heights. CreateLine builds a Net_Line from one record,
 * normalising both comma and period to the current culture's decimal separator.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Windows.Forms;

namespace psm_data_panshet
{
    public static class dp_func
    {
        public const string APP_NAME_PLANSHET = "ДАННЫЕ ПО ПЛАНШЕТУ";
        /// <summary>
        /// Needs at least 11 tab-separated columns: 7 is the id, 8 the material, 9 the length and
        /// 10 the diameter. A diameter that fails to parse, or any exception such as a short
        /// record, gives null. For example, "12,5" and "12.5" both parse as 12.5 in any culture.
        /// </summary>
        public static Net_Line CreateLine(string rec)
        {
            try
            {
                string[] col = rec.Split('\t');
                string ID = col[7].Trim();
                double Dia = -999;
                string decSeparator = CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
                if (double.TryParse(col[10].Trim().Replace(",", decSeparator).Replace(".", decSeparator),out Dia))
                {
                    double Length = 0;
                    int dLength = 0;
                    // The length is parsed as a double, so a fractional value such as "12,5" is kept;
                    // an unparseable value leaves Length at 0 without rejecting the record.
                    double.TryParse(col[9].Trim().Replace(",", decSeparator).Replace(".", decSeparator),out Length);
                    // The length goes into sec.x and sec.y is always 0. The diameter goes into
                    // h1.H, and h2 is 0, both with type "не задан".
                    Net_Line L = new Net_Line(ID, new point2d(Length, dLength), col[8].Trim(), new descrH(Dia, "не задан"),
                        new descrH(0, "не задан"));

                    return L;
                }
                else return null;
            }
            catch
            {
                return null;
            }
        }
    }
    /// <summary>
    /// A value type, so assigning it copies x and y rather than sharing them.
    /// </summary>
    public struct point2d
    {
        public double x;
        public double y;
        public point2d(double _x,double _y){
            x=_x;
            y=_y;

        }
    }
    public class Net_Planshet
    {
        public string Number;
        public List<Net_Node> nds;
        public Net_Planshet(string name)
        {
            Number = name;
            nds = new List<Net_Node>();
        }
        /// <summary>
        /// The list is recreated if it was set to null through the public field, so adding never
        /// fails on a null list; cAdd does the same for connts.
        /// </summary>
        public void nAdd(Net_Node n)
        {
            if (nds == null) nds = new List<Net_Node>();
            nds.Add(n);
        }
        
    }
    public class Net_Obj {
        public string Num;
        public point2d sec;
        public string mater;
        public descrH h1;
        public descrH h2;
        public point2d pos;
        public Net_Obj(string _num, point2d _sec, string _mater, descrH _h1, descrH _h2)
        {
            this.Num = _num;
            this.sec = _sec;
            this.mater = _mater;
            this.h1 = _h1;
            this.h2 = _h2;
        }

    }
    public class Net_Node:Net_Obj
    {
        
        public string sType; 
        public List<Net_Line> connts;
        /// <summary>
        /// Holds a Windows Forms tree node for this network node.
        /// </summary>
        public TreeNode refNode;
        public Net_Node(string _num, point2d _sec, string _mater, descrH _h1, descrH _h2,string _sType) : base(_num, _sec, _mater, _h1, _h2)
        {
            this.sType = _sType;
            connts = new List<Net_Line>();
        }
        public void cAdd(Net_Line cn)
        {
            if (connts == null) connts = new List<Net_Line>();
            connts.Add(cn);
        }
    }
    public class Net_Line:Net_Obj
    {
        /// <summary>
        /// Not set by the constructor, so it stays (0, 0) until assigned.
        /// </summary>
        public point2d posNext;
        public Net_Line(string _num, point2d _sec, string _mater, descrH _h1, descrH _h2) : base(_num, _sec, _mater,_h1,_h2)
        {
            
        }
      
        
    }
    public class descrH
    {
        public double H;
        public string type;
        public descrH(double h,string _t)
        {
            this.H = h;
            this.type = _t;
        }
    }
}
