using System;
using System.Reflection;
using Autodesk.AutoCAD.DatabaseServices;
using obmevel.psm_knl.psm_Kernel;

namespace milania
{
    /// <summary>
    /// Reads routes from a drawing that is not the active one, in the layout the plug-in writes:
    /// the route fields as XData "ПР.СЕТЬ" on the axis, its pipes as XML strings in the Xrecords
    /// "0", "1", ... of the dictionary PSM_DIC_OBJ_ + axis handle.
    /// </summary>
    public static class dwg_loader
    {
        /// <summary>
        /// Route members by their place in the XData after the application name. The GNB picket
        /// (26, 27) and the trench data (46-54), which need more than a value, are not read.
        /// </summary>
        static readonly string[] XdataFields = {
            null, "InvertMake", "TrassaPiket.x", "TrassaPiket.y", "GlobalDia", "TypeComm", "_UGor", "masx", "_Uklon",
            "OutShapka", "ShapkaName", "SetEdit", "ZakName", "AutoUpdate", "flLastEdit", "AutorName", "PublicLastDateTime",
            "PublicFile", "masy", "HStartEx", "HEndEx", "Suff", "NameGroupe", "VirtualAXE", "virtualZemHandleObj", "posID",
            null, null, "GNBStartUklon", "gnbGlobalDia", "_GNBHag", "_GNB_DFut", "_GNB_USTAVKA", "INDEX_PIK", "ListIndex",
            "Type_Otm", "Arch_Settings", null, "dobavkaLEN", "peresLock", "Zaglushka", "type_Connect", "GNB_CCount",
            "HZalojenieControl", "Start_Num_Ugol", "GrName", null, null, null, null, null, null, null, null, null,
            "PikOutMode", "IDKontur", "WorkR", "SelectorT", "SolutionName", "gnbUklon", "StartPiket_IDTrassa",
            "TrbCountSec", "gnbtCount", "GNB_DPackTrb", "gnbTrbMater", "gnbOneTrbDia", "gnbFutMater", "gnbStenkaTrb",
            "gnbStenkaFutl", "DeveloperOrg", "_MaxZemVal" };

        /// <summary>
        /// Fills tr from the XData of its axis ent; false when the axis has none. A value that does
        /// not fit its member leaves the member as it was.
        /// </summary>
        public static bool acadnet_Trassa_GetXdata(ref Trassa tr, Entity ent, Database db)
        {
            if (ent.XData == null) return false;
            TypedValue[] all = ent.XData.AsArray();
            int start = Array.FindIndex(all, v => "ПР.СЕТЬ".Equals(v.Value as string));
            if (start == -1) return false;
            TypedValue[] data = new TypedValue[all.Length - start];
            Array.Copy(all, start, data, 0, data.Length);
            for (int i = 1; i < data.Length && i < XdataFields.Length; i++)
            {
                if (XdataFields[i] == null) continue;
                object target = tr;
                string name = XdataFields[i];
                int dot = name.IndexOf('.');
                if (dot != -1)
                {
                    target = member(target, name.Substring(0, dot), null);
                    name = name.Substring(dot + 1);
                }
                try { member(target, name, data[i].Value); } catch (FormatException) { } catch (InvalidCastException) { }
            }
            return true;
        }

        /// <summary>
        /// Reads the public field or property name of o, or sets it when value is not null.
        /// </summary>
        static object member(object o, string name, object value)
        {
            const BindingFlags bf = BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase;
            FieldInfo f = o.GetType().GetField(name, bf);
            PropertyInfo p = f == null ? o.GetType().GetProperty(name, bf) : null;
            if (value == null) return f != null ? f.GetValue(o) : p.GetValue(o, null);
            Type t = f != null ? f.FieldType : p.PropertyType;
            object v = Convert.ChangeType(value, t);
            if (f != null) f.SetValue(o, v); else p.SetValue(o, v, null);
            return v;
        }

        /// <summary>
        /// Replaces the pipes of tr with those kept in db; reading stops at the first missing
        /// record. True when at least one pipe was read.
        /// </summary>
        public static bool acadnet_Project_XRec_Load(ref Trassa tr, ref Database db)
        {
            tr.Trubs.Clear();
            using (Transaction t = db.TransactionManager.StartTransaction())
            {
                DBDictionary nod = (DBDictionary)t.GetObject(db.NamedObjectsDictionaryId, OpenMode.ForRead);
                string dictName = "PSM_DIC_OBJ_" + tr.AXE.ID;
                if (nod.Contains(dictName))
                {
                    DBDictionary dict = (DBDictionary)t.GetObject(nod.GetAt(dictName), OpenMode.ForRead);
                    for (int i = 0; dict.Contains(i.ToString()); i++)
                    {
                        Xrecord x = (Xrecord)t.GetObject(dict.GetAt(i.ToString()), OpenMode.ForRead);
                        string msg = "";
                        Communic c = obmevel.psm_knl.psm_User.functions.PrComm_xmlFromString(x.Data.AsArray()[0].Value.ToString(), ref msg);
                        if (c == null) continue;
                        c.IndexColl = tr.Trubs.Count;
                        c.MyTrassa = tr;
                        tr.Trubs.Add(c);
                    }
                }
                t.Commit();
            }
            return tr.Trubs.Count > 0;
        }
    }
}
