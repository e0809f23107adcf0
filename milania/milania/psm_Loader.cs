/*
 * Scans model space of the active AutoCAD drawing for height-marker objects and turns each into a
 * piket: a position, up to two heights, and the handles of its linked text and vector entities.
 * The objects are blocks, numeric texts and sized shapes on configured layers. Reload_all_pikets
 * clears the shared collections and calls psm_load_piktes_all_2023, which filters entities by
 * class, layer and type and sorts them into a black set (index 0) and a red set (index 1). It can
 * also match numeric texts to pikets through psm_Regions, and add_Ents_for_piket then draws vector
 * lines and stores each piket's data as XData on its source entity. Heights stored by an earlier
 * run are read back from that XData. MText parsing shares static lists that the fragment callback
 * fills, so those calls must not overlap.
 */
using System;
using System.Collections.Generic;

using milevo;

using obmevel.psm_knl;

using obmevel.psm_knl.psm_Global;

using obmevel.psm_knl.psm_Kernel;

using static obmevel.psm_knl.psm_Global.psm_Vars;

using psm_knl = obmevel.psm_knl;


using Autodesk.AutoCAD.ApplicationServices;

using Autodesk.AutoCAD.DatabaseServices;

using Autodesk.AutoCAD.Geometry;

using Autodesk.AutoCAD.Runtime;

using Autodesk.AutoCAD.EditorInput;

using System.Linq;

namespace milania
{
    public static class psm_Loader
    {
        /// <summary>
        /// Fallback height written into XData when a piket has no H1 or H2. It comes from the same
        /// HErrVAl call that psm_load_piktes_all_2023 uses as EV, the threshold a height must
        /// exceed to count as found.
        /// </summary>
        public static double HErr = obmevel.psm_knl.psm_function_system.HErrVAl();
        /// <summary>
        /// Decimal separator of the current culture. Text heights have both '.' and ',' replaced
        /// with it before double.TryParse, so "12,5" and "12.5" parse alike under any culture.
        /// </summary>
        public static string dsep = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
       
        //данные для фрагментов MTEXT
        public static List<string> GetMLinesNorm = new List<string>();
        /// <summary>
        /// Together with GetMLinesNorm, filled by acadnet_primitive_GetMtextLines while an MText is
        /// exploded. The normal list gets every fragment in order; this one gets only stacked-top
        /// fragments. acadnet_primitive_getMtextFragments clears both before each run.
        /// </summary>
        public static List<string> GetMLinesUP = new List<string>();
        /// <summary>
        /// Location of the last non-stacked fragment seen, used to detect a line break when the
        /// next fragment sits lower; reset to null before each MText.
        /// </summary>
        public static obmevel.psm_knl.psm_Kernel.piket OldLoc = null;


        /// <summary>
        /// Builds a line from the piket point to the centre of its linked text when the stored
        /// vector handle no longer resolves, but does not add it to the drawing. Returns null when
        /// the vector still exists or the text cannot be found. add_Ents_for_piket calls this once
        /// per slot and appends the result.
        /// </summary>
        public static Entity Update_V_Piket(obmevel.psm_knl.psm_Kernel.piket p, Transaction tr, Database db, bool AsAH2, bool AsRed)
        {
            // AsAH2 selects the second height slot (ID_vector2, IDtext2); false selects the first.
            string ID_v = AsAH2 ? p.ID_vector2 : p.ID_vector1;
            Entity Vector = GetEntByHandle(ID_v, db, tr);
            if (Vector == null)
            {

                // Colour index 5 marks the second slot's vector and 6 marks the first's.
                int I = AsAH2 ? 5 : 6;

                string ID_txt = AsAH2 ? p.IDtext2 : p.IDtext1;
                Entity obj = GetEntByHandle(ID_txt, db, tr);
                if (obj != null)
                {
                    Point3d Center = milevo.acad_Func.get_ent_center(obj);
                    Line l = new Line();
                    // Both ends are placed at Z 0, so the vector is flat whatever the elevation of
                    // the text.
                    l.StartPoint = new Autodesk.AutoCAD.Geometry.Point3d(p.x, p.y, 0);
                    l.EndPoint = new Autodesk.AutoCAD.Geometry.Point3d(Center.X, Center.Y, 0);

                    l.Layer = psmSettings.wsVector;
                 
                    l.ColorIndex = I;//как и для отображения зеленой не найденой отметки....
                    return l;
                }
            }
            return null;
        }

        /// <summary>
        /// Fills H1, H2 and the four handle strings of p from XData registered under "ОТМЕТКА v
        /// 3.0", in the order acadnet_Piket_SetXdata writes them. Returns false when that app is
        /// absent or any value is missing or has the wrong type.
        /// </summary>
        public static bool acadnet_Piket_GetXdataByEnt(Entity Ent, ref obmevel.psm_knl.psm_Kernel.piket p)
        {
            try
            {
                object[] data=null;
                if(!acadnet_primitive_read_Xdata_ByEnt(Ent, ref data, "ОТМЕТКА v 3.0")) return false;
                // data[0] is the app name itself, so the values start at index 1. Unboxing with
                // (double) needs an ExtendedDataReal value; anything else throws and lands in the
                // catch.
                p.H1 = new obmevel.psm_knl.psm_Kernel.descrH((double)data[1],"не определен");
                p.H2 = new obmevel.psm_knl.psm_Kernel.descrH((double)data[2],"не определен");
                p.ID_vector1 = (string)data[3];
                p.ID_vector2 = (string)data[4];
                p.IDtext1 = (string)data[5];
                p.IDtext2 = (string)data[6];

                p.NeedFindH = false;//отметка известна, искать не надо

                return true;
            }
            catch
            {
                // Fields assigned before a failing cast keep their new values, so a false result
                // does not mean p was left untouched.
                return false;
            }
        }
        /// <summary>
        /// Returns false for a null entity or one without XData; otherwise returns the outcome of
        /// acadnet_load_data on the full XData array.
        /// </summary>
        public static bool acadnet_primitive_read_Xdata_ByEnt(Entity Ent, ref object[] data, string AppName)
        {
            if (Ent != null)
            {
                ResultBuffer rb = Ent.XData;
                if (rb != null)
                {
                    return acadnet_load_data(ref data, rb.AsArray(), AppName);
                }
            }
            return false;
        }
        /// <summary>
        /// Copies into data the entry whose value text equals AppName plus every entry after it, so
        /// data[0] is the app name. Example: the app found at index 2 of 9 entries gives n = 6 and
        /// a 7-element data. Values of other apps that follow in the same buffer are copied too.
        /// </summary>
        public static bool acadnet_load_data(ref object[] data, TypedValue[] arr, string AppName)
        {
            try
            {
                int I = -1;

                // With an empty AppName the start defaults to the first entry, unless the loop
                // below finds an entry whose text is also empty.
                if (AppName == "")
                {
                    I = 0;
                }
                for (int i = 0; i < arr.Length; i++)
                {
                    // A null Value throws on ToString, and the whole call returns false through
                    // the catch.
                    if (AppName == arr[i].Value.ToString())
                    {
                        I = i;
                        break;
                    }
                }
                if (I == -1) { return false; }


                int n = (arr.Length - 1) - I;
                data = new object[n + 1];

                int k = 0;
                for (int i = I; i < arr.Length; i++)
                {
                    data[k++] = arr[i].Value;
                }
                return true;
            }
            catch { return false; }
        }
        

        /// <summary>
        /// Writes the piket's heights and four handles as XData on ent, in the layout
        /// acadnet_Piket_GetXdataByEnt reads: app name, H1, H2, ID_vector1, ID_vector2, IDtext1,
        /// IDtext2. A null ent is ignored, so pikets whose entity handle did not resolve stay only
        /// in memory.
        /// </summary>
        public static void acadnet_Piket_SetXdata(obmevel.psm_knl.psm_Kernel.piket p, Entity ent, bool AsRed, Database db, Transaction tr)
        {

            if (ent == null) return;

            // A missing height is stored as HErr, so both real slots are always filled.
            double H1 = p.H1 != null ? p.H1.H : HErr;
            double H2 = p.H2 != null ? p.H2.H : HErr;
            
            // One DXF group code per element of data below; the two arrays must keep the same
            // length and order.
            int[] types = {
                (int)DxfCode.ExtendedDataRegAppName,
                (int)DxfCode.ExtendedDataReal,
                (int)DxfCode.ExtendedDataReal,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString
             };

            // AsRed picks a different registered app name; acadnet_Piket_GetXdataByEnt looks only
            // for "ОТМЕТКА v 3.0".
            string AppName = AsRed ? "ОТМ.ПЛ v3.0" : "ОТМЕТКА v 3.0";

            object[] data = new object[]
                {
                    AppName,
                    H1,
                    H2,
                    p.ID_vector1, //может быть пустая строка
                    p.ID_vector2, //может быть пустая строка
                    p.IDtext1,     //может быть пустая строка
                    p.IDtext2     //может быть пустая строка
                };
            acadnet_primitive_write_Xdata(ref ent, types, data, db, tr);
           
        }


        /// <summary>
        /// Pairs dataType[i] with data[i] in a ResultBuffer, registers data[0] as an application
        /// name, and replaces the entity's whole XData. data[0] must be the app name string,
        /// because AutoCAD rejects XData whose app is not in the RegApp table.
        /// </summary>
        public static void acadnet_primitive_write_Xdata(ref Entity ent, int[] dataType, object[] data, Database db, Transaction tr)
        {
            ResultBuffer rb = new ResultBuffer();

            for (int i = 0; i <= data.Length - 1; i++)
            {
                rb.Add(new TypedValue(dataType[i], data[i]));
            }
            // Registration must come before the XData is assigned, for the reason above.
            acadnet_Table_AddRegAppRec((string)data[0], db, tr);
            if (!ent.IsWriteEnabled)
            {
                // Entities usually arrive opened for read (GetEntByHandle opens them ForRead), so
                // they are upgraded here inside the caller's transaction.
                ent.UpgradeOpen();
            }

            ent.XData = rb;

        }
        /// <summary>
        /// Adds a RegAppTableRecord named name if the table lacks one. The table is upgraded to
        /// write only in that case, so repeated calls for an existing name change nothing.
        /// </summary>
        public static void acadnet_Table_AddRegAppRec(string name, Database db, Transaction tr)
        {
            RegAppTable rat = (RegAppTable)tr.GetObject(db.RegAppTableId, OpenMode.ForRead);
            if (!rat.Has(name))
            {
                rat.UpgradeOpen();
                RegAppTableRecord ratr = new RegAppTableRecord();
                ratr.Name = name;
                rat.Add(ratr);
                tr.AddNewlyCreatedDBObject(ratr, true);
            }
        }
       
      

        /// <summary>
        /// Returns the entity types to load: the fixed block, text and mtext types plus any chosen
        /// by the wsacadTypes setting. With an empty pref these are DXF names (INSERT, TEXT). With
        /// pref "ACDB" they become upper-cased class names such as ACDBBLOCKREFERENCE, which
        /// acad_select_type compares against ObjectClass.Name.
        /// </summary>
        public static List<string> psm_getListCriteriaType(string pref = "")
        {

            List<string> L = new List<string> { "INSERT", "TEXT", "MTEXT" };
            List<string> L2 = new List<string> { pref + "BLOCKREFERENCE", pref + "TEXT", pref + "MTEXT" };



            // Both lists are new on each call, so AddRange below never grows a shared list.
            List<string> type_Criteria = pref == "" ? L : L2;

            if (obmevel.psm_knl.psm_Global.psm_Vars.psmSettings != null && obmevel.psm_knl.psm_Global.psm_Vars.psmSettings.wsacadTypes != null)
            {
                // A setting of "ВСЕ" or an empty string adds nothing, leaving only the three fixed
                // types.
                string S = obmevel.psm_knl.psm_Global.psm_Vars.psmSettings.wsacadTypes.ToUpper();
                //без фильтра загружаем все
                if (S != "ВСЕ" && S != "")
                {
                    // Keywords are replaced as substrings within the semicolon list. Example:
                    // "КРУГ;ПОЛИ" with pref "ACDB" becomes
                    // "ACDBCIRCLE;ACDBPOLYLINE;ACDBLWPOLYLINE", one keyword yielding two types.
                    S = S.Replace("ТОЧКА", pref + "POINT");
                    S = S.Replace("КРУГ", pref + "CIRCLE");
                    S = S.Replace("ЭЛЛИПС", pref + "ELLIPSE");
                    S = S.Replace("ДУГА", pref + "ARC");
                    S = S.Replace("ПОЛИ", pref + "POLYLINE;" + pref + "LWPOLYLINE");
                    S = S.Replace("ШТРИХ", pref + "HATCH");

                    // An item that is not a known keyword is kept as typed (upper-cased), and a
                    // trailing ';' adds an empty entry.
                    string[] SS = S.Split(';');
                    type_Criteria.AddRange(SS);
                }
            }
            return type_Criteria;
        }

        /// <summary>
        /// True when some entry of list occurs as a substring of L, so an entry "ОТМ" matches layer
        /// "ОТМЕТКИ_1". L equal to NotLoad is rejected first; the loader passes "0", so layer 0
        /// never qualifies. An empty entry in list matches every L.
        /// </summary>
        public static bool InList(List<string> list,string L,string NotLoad)
        {
            if (L == NotLoad) return false;
            if (list == null) return false;

            // Find returns the first matching entry, so null means no entry matched.
            string s = list.Find(x => L.IndexOf(x) != -1);
            return s != null;
        }

        /// <summary>
        /// Reads one of four semicolon settings: block names or layer names, for the red set when
        /// asRed. Returns the distinct upper-case entries. Returns null when the settings, the
        /// chosen value or its text is empty, and InList then rejects every name.
        /// </summary>
        public static List<string> psm_getListCriteria(bool asRed, bool asBlockName)
        {
            //определяем список маркеров или список слоев по которым будем фильтровать объекты
            if (obmevel.psm_knl.psm_Global.psm_Vars.psmSettings == null) return null;

            string V_Blk = null;

            if (asBlockName)
            {
                V_Blk = asRed ? psmSettings.wsBlkNames_RED : psmSettings.wsBlkNames;
            }
            else
            {
                V_Blk = asRed ? psmSettings.wsPikets_RED : psmSettings.wsPikets;
            }

            if (V_Blk == null) return null;

            V_Blk = V_Blk.ToUpper();

            if (V_Blk != "")
            {
                // The HashSet drops duplicates. InList only tests whether any entry matches, so
                // the resulting order does not matter.
                HashSet<string> hset = new HashSet<string>();
                string[] v = V_Blk.Split(';');
                foreach (string vs in v)
                {
                    hset.Add(vs.ToUpper());
                }
                return hset.ToList();
            }
            else
            {
                return null;
            }
        }



        /// <summary>
        /// Area of a circle with the configured minimum piket radius; StdAreaMax does the same with
        /// the maximum radius.
        /// </summary>
        public static double StdAreaMin()
        {
            double R = psmSettings.minPiketRadius;
            return Math.PI * R * R;
        }
        public static double StdAreaMax()
        {
            double R = psmSettings.maxPiketRadius;
            return Math.PI * R * R;
        }

        /// <summary>
        /// Accepts a when, rounded to two decimals, it lies between the rounded min and max areas
        /// inclusive. Example: minPiketRadius 0.5 gives 0.785… → 0.79, so an area of 0.786 (→ 0.79)
        /// passes.
        /// </summary>
        public static bool isValidArea(double a)
        {
            double A = Math.Round(a, 2);

            return (A >= Math.Round(StdAreaMin(), 2) && A <= Math.Round(StdAreaMax(), 2));
        }



        /// <summary>
        /// Treats a polyline as a piket symbol when it has at least two vertices and its
        /// bounding-box circle area is in range. The cast needs a Polyline, which holds because the
        /// loader calls this only for LWPOLYLINE.
        /// </summary>
        public static bool IsPLPik(Entity ent)
        {
            Polyline PL = (Polyline)ent;
            if (PL.NumberOfVertices < 2) return false;
            return isValidArea(GetAreaRound(PL));
        }
        /// <summary>
        /// Estimates area as a circle whose diameter is the larger side of the geometric extents,
        /// not the shape's true area. Example: extents 2 × 1 give R = 1 and π ≈ 3.14. An entity
        /// whose extents cannot be computed returns 0, which fails isValidArea unless the minimum
        /// radius is 0.
        /// </summary>
        public static double GetAreaRound(Entity ent)
        {
            double dr; try
            {
                Extents3d extP = ent.GeometricExtents;

                double DX = extP.MaxPoint.X - extP.MinPoint.X;
                double DY = extP.MaxPoint.Y - extP.MinPoint.Y;
                double D = Math.Max(DX, DY);
                double R = D / 2;

                dr = Math.PI * R * R;
            }
            catch
            {
                dr = 0;
            }
            return dr;

        }
        /// <summary>
        /// Size test for shapes used as piket symbols. Points always pass. Circle and arc radii
        /// must lie within the min/max radius inclusive, and both ellipse radii must lie strictly
        /// inside it. Hatches use the extents-area test. Types without a case keep R = 0, so they
        /// pass only when minPiketRadius is 0 or less.
        /// </summary>
        public static bool IsSizeECAH(Entity ent)
        {

            if (ent is DBPoint)
            {
                //Если объект представлет собой точку, возвращаем сразу так - ее размер всегда 0
                return true;
            }

            double R = 0;

            double _maxR = psmSettings.maxPiketRadius;
            double _minR = psmSettings.minPiketRadius;

            // Matching on the runtime type name means only these exact classes get a case; a
            // derived class falls to default.
            switch (ent.GetType().Name)
            {
                case "Circle": R = (ent as Circle).Radius; break;
                case "Arc": R = (ent as Arc).Radius; break;

                case "Ellipse":


                    double minR = (ent as Ellipse).MinorRadius;
                    double MR = (ent as Ellipse).MajorRadius;

                    // Returns directly, so the shared radius checks below do not apply to
                    // ellipses.
                    return (minR < _maxR && minR > _minR && MR < _maxR && MR > _minR);

                case "Hatch":
                    try
                    {
                        return isValidArea(GetAreaRound(ent));
                    }
                    catch
                    {
                        return false;

                    }
                default: break;
            }




            if (R > _maxR) return false;
            if (R < _minR) return false;
            return true;
        }
        /// <summary>
        /// Makes a piket at the entity's reference point. Circles, ellipses, arcs and points use
        /// their centre or position, including its Z. Other types use the centre of their geometric
        /// extents and take Z from Hatch or Polyline elevation only when IsZ. Unless AsText, stored
        /// XData is tried next, then a Z above EV as H1. The entity handle always becomes the piket
        /// ID.
        /// </summary>
        public static psm_knl.psm_Kernel.piket acadnet_primitive_GetCentrByEnt(Entity Ent, bool IsZ, double EV, bool AsText)
        {
            // Z starts at EV, so an entity with no Z source never passes the C.Z > EV test below.
            Point3d C = new Point3d(0, 0, EV);

            //так как нужный слой может появиться позже, то надо загружать объект более привычным способом
            psm_knl.psm_Kernel.piket Pik = null;

            switch (Ent.GetType().Name)
            {
                case "Circle":
                    C = ((Circle)Ent).Center;
                    break;
                case "Ellipse":
                    C = ((Ellipse)Ent).Center;
                    break;
                case "Arc":
                    C = ((Arc)Ent).Center;
                    break;
                case "DBPoint":
                    C = ((DBPoint)Ent).Position;
                    break;
                default:
                    // Pik is created here from the extents centre, so the fallback constructor
                    // below is skipped and C supplies only Z.
                    psm_knl.psm_Kernel.piket Extents = acadnet_Primitive_GetExtents_ByID_or_Ent(Ent);
                    Pik = psm_knl.psm_Kernel.piket.Center(Extents);
                    if (IsZ)
                    {
                        if (Ent is Hatch)
                        {
                            C = new Point3d(Pik.x, Pik.y, (Ent as Hatch).Elevation);
                        }
                        if (Ent is Polyline)
                        {
                            C = new Point3d(Pik.x, Pik.y, (Ent as Polyline).Elevation);
                        }
                    }
                    break;
            }


            if (Pik == null)
            {
                Pik = new psm_knl.psm_Kernel.piket(C.X, C.Y, null, null);
            }

            if (!AsText)//если мы грузим текст, то и ХЗ не ищем - т.к. этот производится на втором проходе
            {
                // NeedFindH is set before the XData read, which clears it when stored heights are
                // found.
                Pik.NeedFindH = true;
                if (!acadnet_Piket_GetXdataByEnt(Ent, ref Pik))
                {
                    // Z counts as a height only when strictly above EV; otherwise NeedFindH stays
                    // true and the piket waits for text matching.
                    if (IsZ && C.Z > EV)
                    {
                        Pik.H1 = new psm_knl.psm_Kernel.descrH(C.Z, "не определен");
                        Pik.NeedFindH = false;
                    }
                }
            }

            Pik.ID = Ent.Handle.ToString();

            return Pik;
        }
        /// <summary>
        /// Builds a piket from the min corner of the geometric extents with the max corner added,
        /// which piket.Center then turns into a centre. GeometricExtents can throw for entities
        /// without extents, and nothing here catches that.
        /// </summary>
        public static psm_knl.psm_Kernel.piket acadnet_Primitive_GetExtents_ByID_or_Ent(
            Entity aEnt)
        {
            psm_knl.psm_Kernel.piket Result = null;

            Extents3d ext = aEnt.GeometricExtents;
            Result = new piket(ext.MinPoint.X, ext.MinPoint.Y, null, null);
            Result.Add(new piket(ext.MaxPoint.X, ext.MaxPoint.Y, null, null));

            return Result;
        }



        /// <summary>
        /// Parses the entity's text as a number into val and returns whether that worked. DBText
        /// uses its trimmed string; MText uses only its first fragment. Other entity types and
        /// empty text return false and leave val unchanged; a failed parse sets val to 0.
        /// </summary>
        public static bool IsStrNum(Entity ent, ref double val)
        {
            string S = "";

            if (ent is DBText)
            {
                S = (ent as DBText).TextString.Trim();
            }
            if (ent is MText)
            {
                S = acadnet_primitive_getMtextFragments(ent as MText, 1, null);
            }

            if (S == "") return false;

            // Both separators map to dsep, so "12,35" and "12.35" both read as 12.35.
            S = S.Replace(".", dsep);
            S = S.Replace(",", dsep);
            // Removes the AutoCAD %%U underline code, so an underlined height still parses.
            S = S.Replace("%%U", "");

            return double.TryParse(S, out val);
        }

        /// <summary>
        /// Explodes the MText into fragments through the callback and joins the normal-list texts.
        /// Count -1 joins all; otherwise the first Count are joined when there are that many, else
        /// "" is returned. Example: three fragments with Count 1 give only the first; Count 4 gives
        /// "".
        /// </summary>
        public static string acadnet_primitive_getMtextFragments(MText ObjMT,
                                                 int Count,
                                                 List<string> UpStr, List<string> NormStr = null)
        {
            //работает без блоков БК!!! только для текстов сортом выше
            GetMLinesNorm.Clear();
            GetMLinesUP.Clear();
            OldLoc = null;

            // ExplodeFragments calls acadnet_primitive_GetMtextLines once per fragment before
            // returning, so the lists are complete on the next line.
            ObjMT.ExplodeFragments(acadnet_primitive_GetMtextLines);

            UpStr = GetMLinesUP;
            NormStr = GetMLinesNorm;
            string R = "";
            if (GetMLinesNorm != null)
            {
                if (Count == -1)
                {
                    for (int i = 0; i <= GetMLinesNorm.Count - 1; i++)
                    {
                        R += GetMLinesNorm[i];
                    }
                }
                else
                {
                    if (GetMLinesNorm.Count >= Count)
                    {
                        for (int i = 0; i <= Count - 1; i++)
                        {
                            R += GetMLinesNorm[i];
                        }
                    }
                }
            }
            return R;
        }

        /// <summary>
        /// Fragment callback for ExplodeFragments. Stacked-top text is wrapped as ^text^ and also
        /// recorded in GetMLinesUP. A non-stacked fragment lower than the previous one gets a
        /// leading '\n'. Every fragment goes into GetMLinesNorm; errors are swallowed and exploding
        /// always continues.
        /// </summary>
        private static MTextFragmentCallbackStatus acadnet_primitive_GetMtextLines(
        MTextFragment Param,
        object myData
        )
        {
            try
            {
                string S = Param.Text;

                Point3d L = Param.Location;

                bool ST = Param.StackTop;
                bool SB = Param.StackBottom;

                if (ST)
                {
                    S = "^" + S + "^";
                }

                // Only non-stacked fragments move OldLoc, so stacked parts do not trigger line
                // breaks. On the first one OldLoc equals its own location, so it never gets a
                // '\n'.
                if (!ST & !SB)
                {
                    if (OldLoc == null)
                    {
                        Point3d cc = Param.Location;
                        OldLoc = new psm_knl.psm_Kernel.piket(cc.X, Param.Location.Y, null, null);
                    }
                    if (L.Y < OldLoc.y) { S = '\n' + S; }
                    OldLoc = new psm_knl.psm_Kernel.piket(L.X, L.Y, null, null);
                }

                if (ST) { GetMLinesUP.Add(S); }
                GetMLinesNorm.Add(S);
            }
            catch { }
            return MTextFragmentCallbackStatus.Continue;
        }

        /// <summary>
        /// Makes a piket at the block's insertion point with heights read from attributes. With
        /// ListH, the first attribute whose tag matches a listed name gives H1 and a later matching
        /// one gives H2; without ListH, tags H1 and H2 are used. With no attribute height, earlier
        /// XData is tried, then the insertion Z when isZ. NeedFindH stays true unless H1 ends above
        /// EV.
        /// </summary>
        public static psm_knl.psm_Kernel.piket acadnet_primitive_loadPiketAsBlockRef(
                          BlockReference blk,
                          Transaction tr,
                          ref string[] ListH,
                          bool isZ,
                          double EV
        )
        {

            //если ListH - не определен - тогда берем "H1", "H2"

            descrH H1 = null; descrH H2 = null;

            AttributeCollection AtrBlock = blk.AttributeCollection;

            if (AtrBlock != null && AtrBlock.Count > 0)
            {
                for (int j = 0; j <= AtrBlock.Count - 1; j++)
                {
                    try
                    {
                        DBObject acadObj = tr.GetObject(AtrBlock[j], OpenMode.ForRead);
                        AttributeReference att=(AttributeReference)acadObj;

                        // Both separators become dsep, so "120.5" and "120,5" parse the same.
                        string TVal = att.TextString.Replace('.', ',');

                        TVal = TVal.Replace(".", dsep).Replace(",", dsep);

                        double H_Val = 0;

                        
                        //на входе "1;120" - значение высоты берем из 2-ой составляющей
                        if (TVal.IndexOf(";") != -1)
                        {
                            // For "1;120" only "120" is used; "1;" leaves an empty part that fails
                            // to parse.
                            TVal = TVal.Split(';')[1].Trim();
                        }
                        

                        if (double.TryParse(TVal, out H_Val))
                        {
                            if (ListH != null)
                            {
                                // A matching tag fills H1 while H1 is still null. Once H1 is set,
                                // the next attribute with a matching tag fills H2 and stops this
                                // inner loop. Example: ListH {"H","HP"} with attributes H=120.5
                                // then HP=121 gives H1 120.5 and H2 121.
                                for (int n = 0; n <= ListH.Length - 1; n++)
                                {
                                    if (att.Tag.ToUpper() == ListH[n].ToUpper() && H1 == null)
                                    {
                                        H1 = new descrH(H_Val,"не определен");
                                    }
                                    else if (att.Tag.ToUpper() == ListH[n].ToUpper() && H1 != null)
                                    {
                                        H2 = new descrH(H_Val, "не определен");
                                        break;
                                    }
                                }
                            }
                            else
                            {
                                // Without ListH, a later attribute with the same tag overwrites an
                                // earlier value.
                                if (att.Tag.ToUpper() == "H1")
                                {
                                    H1 = new descrH(H_Val, "не определен");
                                }
                                if (att.Tag.ToUpper() == "H2")
                                {
                                    H2 = new descrH(H_Val, "не определен");
                                }

                            }
                        }
                    }
                    catch { }

                }
            }

            string ID = blk.Handle.ToString();//дескриптор объекта

            //помещаем в пикеты объект - если отметок нет - объект "проверяем" позже
            psm_knl.psm_Kernel.piket Pik = new psm_knl.psm_Kernel.piket(blk.Position.X, blk.Position.Y, null, null);

            bool CheckPik = false;


            // XData is checked only when no attribute gave a height. A successful read fills Pik
            // directly and sets CheckPik, so the local H1 and H2 are not used.
            if (H1 == null && H2 == null)
            {
                //проверяем встроенные в программу атрибуты - если они были получены предыдущими версиями программы!
                CheckPik = acadnet_Piket_GetXdataByEnt(blk, ref Pik);

                if (!CheckPik)
                {
                    //новый алгоритм от 24.06.2021 - загружаем Z-координату
                    if (isZ && blk.Position.Z > EV)
                    {
                        H1 = new descrH(blk.Position.Z, "не определен");
                    }
                }


            }


            if (!CheckPik)
            {

                // A lone H2 is promoted to H1, the slot later code tests, and H2 keeps its value
                // too.
                if (H1 == null && H2 != null)
                {
                    H1 = H2;
                }
                Pik.H1 = H1;
                Pik.H2 = H2;
            }
            else
            {
                if (Pik.H1 == null && Pik.H2 != null)//такие Z координаты бывают
                {
                    Pik.H1 = Pik.H2;
                }
            }

            Pik.ID = ID;
            Pik.NeedFindH = true;//попытка поиска отметки для этого пикета
            // This overrides the NeedFindH = false set by the XData read, so a restored H1 at or
            // below EV is searched again.
            if (Pik.H1 != null && Pik.H1.H > EV)
            {
                Pik.NeedFindH = false;
            }


            return Pik;
        }

        /// <summary>
        /// Sets IsLocked and IsFrozen together on each named layer that exists: true locks and
        /// freezes, false unlocks and thaws. Missing names are skipped, and an error on one layer
        /// is swallowed without stopping the rest. The transaction commits whatever succeeded; a
        /// null list does nothing.
        /// </summary>
        public static void acad_Layer_SetLook(List<string> names, bool Lock)
        {
            if (names == null) return;

            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;

            Database acDB = acDoc.Database;
            using (DocumentLock loc = acDoc.LockDocument())
            {
                using (Transaction acTr = acDB.TransactionManager.StartTransaction())
                {
                    LayerTable acLyrTbl; acLyrTbl = acTr.GetObject(acDB.LayerTableId, OpenMode.ForWrite) as LayerTable;

                    foreach (string s in names)
                    {
                        if (acLyrTbl.Has(s))
                        {
                            try
                            {
                                ObjectId acLyrTblRec; acLyrTblRec = acTr.GetObject(acLyrTbl[s], OpenMode.ForRead).Id;

                                LayerTableRecord acLyrTblRec2; acLyrTblRec2 = acTr.GetObject(acLyrTblRec, OpenMode.ForRead) as LayerTableRecord;
                                acLyrTblRec2.UpgradeOpen();
                                acLyrTblRec2.IsLocked = Lock;
                                acLyrTblRec2.IsFrozen = Lock;
                            }
                            catch { }
                        }
                    }
                    acTr.Commit();


                }
            }
        }
        /// <summary>
        /// Concatenates the non-null lists in order and keeps duplicates.
        /// </summary>
        public static List<string> psm_List_summ(List<string>[] LL)
        {
            List<string> L = new List<string>();
            foreach (List<string> lis in LL)
            {
                if (lis != null)
                {
                    L.AddRange(lis);
                }
            }
            return L;
           
        }
        /// <summary>
        /// Compares the upper-cased runtime class name of id, such as ACDBCIRCLE, against the list,
        /// so the list needs the "ACDB"-prefixed form from psm_getListCriteriaType.
        /// </summary>
        public static bool IsFiletrType(ObjectId id, List<string> type_Criteria)
        {
            string S = id.ObjectClass.Name.ToUpper();

            return type_Criteria.Contains(S);

        }
        //фильтрация объектов по типу
        public static List<Entity> acad_select_type(
        BlockTableRecord btr, List<string> type_Criteria
        )
        {
            List<Entity> EntList = new List<Entity>();
            // Class names come from the ObjectId without opening the object, so only entities of a
            // wanted type are opened.
            foreach (ObjectId id in btr)
            {
                if(type_Criteria.Contains(id.ObjectClass.Name.ToUpper()))
                {
                    // id.GetObject opens through the top transaction, so this needs the caller's
                    // transaction to be open; erased entities are dropped.
                    Entity ent = (Entity)id.GetObject(OpenMode.ForRead);
                    if (ent != null && !ent.IsErased)
                    {
                        EntList.Add(ent);
                    }
                }
            }
            return EntList;
        }

      
        /// <summary>
        /// Main load: collects pikets and numeric texts from model space into BufferPik and
        /// BufferTxt, with index 0 for the black layer set and 1 for the red. It unlocks and thaws
        /// the piket layers, filters entities by class, layer and DXF type, and hands each to its
        /// loader. After the commit it can match texts to pikets, then adds vectors and XData. Each
        /// buffer array needs two elements.
        /// </summary>
        public static void psm_load_piktes_all_2023(
            ref psm_knl.psm_Kernel.arrPikets[] BufferPik,
            ref psm_knl.psm_Kernel.arrPikets[] BufferTxt,
            
            bool asTextLoad, ref List<DateTime> tt)
        {
            //грузим пикеты на чертеже - все - горизонтали и красные

            //нужно определить критерий для загрузки объектов (слои где ищем ковры)


            List<string> type_Criteria = psm_getListCriteriaType();
            // Class-name form for acad_select_type; the unprefixed type_Criteria is checked below
            // against DXF names.
            List<string> type_Criteria_2 = psm_getListCriteriaType("ACDB");
            
            // Layer filters, index 0 black and index 1 red; a null entry matches nothing.
            List<string>[] Black_lay = { psm_getListCriteria(false, false) , psm_getListCriteria(true, false) };

            //размораживаем и разблокируем слои пикетов
            acad_Layer_SetLook(psm_List_summ(Black_lay), false);

            List<string>[] Black_lay_Blk = { psm_getListCriteria(false, true), psm_getListCriteria(true, true) };


            // Attribute tag lists per set. An empty or null setting leaves Atr[i] null, so the
            // block loader falls back to tags H1 and H2.
            string[][] Atr = new string[2][];
            string[] VV = { psmSettings.wsBlkATT, psmSettings.wsBlkATT_RED };
            for (int i = 0; i <= 1; i++)
            {
                if (VV[i] != null && VV[i] != "")
                {
                    Atr[i] = VV[i].Split(';');
                }
            }

            double EV = obmevel.psm_knl.psm_function_system.HErrVAl();
            // Z coordinates are used as heights only when the Get_At_Z setting equals "Да".
            bool isZ = psmSettings.Get_At_Z == "Да";


            Document acDoc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (acDoc == null) return;
            Database acDB = acDoc.Database;

            using (DocumentLock loc = acDoc.LockDocument())
            {
                using (Transaction acTr = acDB.TransactionManager.StartTransaction())
                {
                
                    ObjectId btrId = SymbolUtilityServices.GetBlockModelSpaceId(acDB);
                    BlockTableRecord btr = (BlockTableRecord)acTr.GetObject(btrId, OpenMode.ForRead);

                    tt.Add(DateTime.Now);
                    List<Entity> EntList = acad_select_type(btr, type_Criteria_2);
                    tt.Add(DateTime.Now);

                    
                    foreach (Entity ent in EntList)
                    {
                        string layer_name = ent.Layer.ToUpper();

                        // Layer 0 is excluded from both sets.
                        bool[] cl = { InList(Black_lay[0], layer_name, "0"), InList(Black_lay[1], layer_name, "0") };
                        // A layer matching both sets goes to black (0); one matching neither is
                        // skipped by the next test.
                        int k = cl[0] ? 0 : 1;

                        
                        if (cl[0] || cl[1])
                        {

                            // DXF names such as INSERT, TEXT and LWPOLYLINE match the unprefixed
                            // type_Criteria.
                            string objNameType = ent.GetRXClass().DxfName.ToUpper();

                            //типа поиска вначале - проверка по типу объекта

                            if (type_Criteria.Contains(objNameType))
                            {

                                if (objNameType == "TEXT" || objNameType == "MTEXT")
                                {
                                    if (asTextLoad)
                                    {
                                        
                                        // Texts load only when asTextLoad, and a text that does
                                        // not parse as a number is ignored.
                                        double val1=EV;

                                        if (IsStrNum(ent, ref val1))
                                        {
                                                // AsText true skips the XData and Z lookup; the
                                                // parsed value becomes H1 instead.
                                                psm_knl.psm_Kernel.piket pp1 = acadnet_primitive_GetCentrByEnt(ent, isZ, EV,true);
                                                pp1.H1 =new descrH( val1,"не определен");
                                                BufferTxt[k].Add(pp1);
                                        }
                                    }
                                }
                                else
                                {

                                    psm_knl.psm_Kernel.piket Pik1 = null;

                                    if (objNameType == "INSERT") //Блок
                                    {
                                        string myOriginalName = acad_Func.OriginalNameBlock((ent as BlockReference), acTr).ToUpper();

                                        // A block is loaded only when its name from
                                        // acad_Func.OriginalNameBlock contains an entry of the
                                        // set's block-name list; a null list rejects every block.
                                        if (InList(Black_lay_Blk[k], myOriginalName, ""))
                                        {

                                            Pik1 = acadnet_primitive_loadPiketAsBlockRef((ent as BlockReference), acTr, ref Atr[k], isZ, EV);
                                        }
                                    }
                                    else if (objNameType == "LWPOLYLINE")
                                    {
                                        // Only LWPOLYLINE takes the polyline area test; every
                                        // other non-text, non-block type goes through IsSizeECAH.
                                        if (IsPLPik(ent))
                                        {
                                            Pik1 = acadnet_primitive_GetCentrByEnt(ent, isZ, EV,false);
                                        }
                                    }
                                    else if (IsSizeECAH(ent))
                                    {
                                        Pik1 = acadnet_primitive_GetCentrByEnt(ent, isZ, EV,false);
                                    }
                                    if (Pik1 != null)
                                    {
                                        BufferPik[k].Add(Pik1);
                                    }
                                }
                            }
                        }

                    };//цикл по списку объектов

                    // The commit comes before text matching and drawing, and add_Ents_for_piket,
                    // which runs after this, starts its own transaction.
                    acTr.Commit();

                }
            }

            tt.Add(DateTime.Now);


            // Text matching runs per set, pairing black pikets with black texts and red with red;
            // i>0 marks the red set.
            if (asTextLoad)
            {
                for (int i = 0; i < 2; i++)
                {
                    Find_H_Text(BufferPik[i], BufferTxt[i],(i>0),ref tt);
                }
            }

            //добавляем объекты на чертеже для визуализации результата

            for (int i = 0; i < 2; i++)
            {
                // With UpdateVPiket true, vector lines whose handles no longer resolve are
                // recreated, and XData is rewritten for pikets with H1.
                add_Ents_for_piket(
                    ref BufferPik[i],
                    true,
                    (i>0));
            }
            // Timestamps: two around selection, one after the commit, four per Find_H_Text call
            // and this last one, so 12 with text loading and 4 without.
            tt.Add(DateTime.Now);

        }
        /// <summary>
        /// Lists the milliseconds between consecutive timestamps, one per line; fewer than two
        /// stamps give "". Example: stamps at 0, 40 and 95 ms give "40\n55\n".
        /// </summary>
        public static string TimeReport(List<DateTime> tt)
        {
            string S = "";
            for(int i = 0; i < tt.Count-1; i++)
            {
                DateTime t1 = tt[i];
                DateTime t2 = tt[i + 1];
                TimeSpan span = t2 - t1;
                S += span.TotalMilliseconds.ToString() + '\n';
            }
            return S;
        }
        /// <summary>
        /// Matches numeric texts to pikets of one set through psm_Regions. It clears its state,
        /// scans texts (flag true), then pikets (flag false), and runs FindText. It then calls
        /// add_Ents_for_piket in the mode that appends each searched piket's AcadObj. tt gets a
        /// stamp after each stage.
        /// </summary>
        public static void Find_H_Text(psm_knl.psm_Kernel.arrPikets piks,
            psm_knl.psm_Kernel.arrPikets objTxts, bool asRed, ref List<DateTime> tt)
        {
            psm_Regions.RegClear();
            


            psm_Regions.Scan(objTxts, true);
            tt.Add(DateTime.Now);




            psm_Regions.Scan(piks, false);
            tt.Add(DateTime.Now);



            psm_Regions.FindText(piks, objTxts);
            tt.Add(DateTime.Now);


            add_Ents_for_piket(ref piks, false, asRed);
            tt.Add(DateTime.Now);

        }

        /// <summary>
        /// Reloads every piket. It clears the four global collections and loads through
        /// psm_load_piktes_all_2023, with texts only when the Find_Hval setting is "Да". It then
        /// counts pikets with height errors per set and, if asMsg, shows timings and counts in a
        /// message box.
        /// </summary>
        public static void Reload_all_pikets(bool asMsg)
        {

            mggtPiketsAll.Clear();
            RedPiketsAll.Clear();


            Source_PiketHVal_Black.Clear();
            Source_PiketHVal_Red.Clear();


            bool arg = psmSettings.Find_Hval == "Да";


            // Index 0 holds the black collections and index 1 the red ones, matching the k index
            // used while loading.
            psm_knl.psm_Kernel.arrPikets[] buffer1 = { mggtPiketsAll, RedPiketsAll };
            psm_knl.psm_Kernel.arrPikets[] buffer2 = { Source_PiketHVal_Black, Source_PiketHVal_Red };
           

            List < DateTime > tt = new List<DateTime>();

            psm_load_piktes_all_2023(ref buffer1, ref buffer2, arg, ref tt);


            // Select_HErrors runs before CountErrPik is read for each set.
            mggtPiketsAll.Select_HErrors();
            int _n = mggtPiketsAll.CountErrPik;

            RedPiketsAll.Select_HErrors();
            int _nred = RedPiketsAll.CountErrPik;


            // Message lines: the stage timings, then loaded/error counts for each set, then the
            // number of texts per set.
            if (asMsg)
            {
                System.Windows.Forms.MessageBox.Show(
            TimeReport(tt)+ '\n' + 
            mggtPiketsAll.Count.ToString() + '/'
            + _n.ToString() + " загр. сущ. отм." + '\n' +
            RedPiketsAll.Count.ToString() + '/'
            + _nred.ToString() + " загр. проект. отм." + '\n' +
            Source_PiketHVal_Black.Count.ToString() + " text сущ. отм." + '\n' +
            Source_PiketHVal_Red.Count.ToString() + " text проект. отм.");
            }



        }



        /// <summary>
        /// Resolves a hexadecimal handle string, as written by Handle.ToString, to an entity opened
        /// for read. Example: "1A3" becomes 419. An empty string, bad hex, an unknown handle or a
        /// non-entity object all return null.
        /// </summary>
        public static Entity GetEntByHandle(string H, Database db, Transaction tr)
        {
            if (H == "") return null;
            try
            {
                long val = Convert.ToInt64(H, 16);
                Handle dbHandl = new Handle(val);
                ObjectId ID = db.GetObjectId(false, dbHandl, 0);
                return (Entity)tr.GetObject(ID, OpenMode.ForRead);
            }
            catch { return null; }
        }
        /// <summary>
        /// Updates the drawing for one piket set in model space within a single transaction. With
        /// UpdateVPiket, vector lines are recreated where needed, their handles stored, and XData
        /// rewritten when the piket has H1. Without it, each piket still flagged NeedFindH with an
        /// AcadObj has it added on the vector layer, its handle stored as ID_vector1, and XData
        /// written.
        /// </summary>
        public static void add_Ents_for_piket(ref psm_knl.psm_Kernel.arrPikets piks, bool UpdateVPiket, bool asRed)
        {
            string Name_of_Layer_Vector = psmSettings.wsVector;
            acad_Func.acadnet_add_Layer(Name_of_Layer_Vector);


            Document acDoc = Application.DocumentManager.MdiActiveDocument;
            Database acDB = acDoc.Database;

            using (DocumentLock loc = acDoc.LockDocument())
            {
                using (Transaction acTr = acDB.TransactionManager.StartTransaction())
                {
                    BlockTable BT = (BlockTable)acTr.GetObject(acDB.BlockTableId, OpenMode.ForWrite);
                    BlockTableRecord btr = (BlockTableRecord)acTr.GetObject(BT[BlockTableRecord.ModelSpace],
                    OpenMode.ForWrite);

                    foreach (psm_knl.psm_Kernel.piket p in piks)
                    {

                        //сам объект не переносим как это было в плагине по причине - точки вставки

                        if (UpdateVPiket)
                        {

                            // Both height slots are checked independently; either, both or neither
                            // may yield a new line.
                            Entity v1 = Update_V_Piket(p, acTr, acDB, false, asRed);
                            Entity v2 = Update_V_Piket(p, acTr, acDB, true, asRed);
                            if (v1 != null)
                            {
                                btr.AppendEntity(v1);
                                acTr.AddNewlyCreatedDBObject(v1, true);
                                
                                // The handle is read after AppendEntity because an entity gets its
                                // handle only when added to the database.
                                p.ID_vector1=v1.Handle.ToString();
                            }
                            if (v2 != null)
                            {
                                btr.AppendEntity(v2);
                                acTr.AddNewlyCreatedDBObject(v2, true);
                                
                                p.ID_vector2 = v2.Handle.ToString();
                            }

                            ///если у пикета есть ссылка на Handle то хотя бы эту информацию надо обновить,если 
                            ///Handle = "", значит пикет существует только в памяти (при первой загрузке не удается загрузить его 
                            ///в XDATA)

                            Entity piket_ent = GetEntByHandle(p.ID, acDB, acTr);



                        // XData is written only for pikets with H1; acadnet_Piket_SetXdata ignores
                        // a null piket_ent, such as one from an empty p.ID.
                        if (p.H1 != null) { acadnet_Piket_SetXdata(p, piket_ent,false, acDB, acTr); }
                        }
                        else
                        {

                            if (p.NeedFindH)
                            {
                                // AcadObj must be an Entity not yet in the database, since it is
                                // appended here; a null AcadObj is skipped.
                                Entity piket_ent1 = (Entity)p.AcadObj;
                                if (piket_ent1 != null)
                                {

                                    // The object goes on the vector layer, not on the piket's
                                    // layer.
                                    piket_ent1.Layer = Name_of_Layer_Vector;

                                    btr.AppendEntity(piket_ent1);
                                    acTr.AddNewlyCreatedDBObject(piket_ent1, true);

                                    p.ID_vector1=piket_ent1.Handle.ToString();
                                    
                                    Entity piket_ent = GetEntByHandle(p.ID, acDB,acTr);

                                    acadnet_Piket_SetXdata(p, piket_ent, false, acDB, acTr);




                                }
                            }
                        }

                    }
                    // Nothing is saved unless this commit is reached; an exception earlier in the
                    // loop discards every change made by this call.
                    acTr.Commit();
                }
            }

        }
    }
}
