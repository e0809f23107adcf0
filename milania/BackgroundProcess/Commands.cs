/*
 * Runs long AutoCAD passes on worker threads while a shared progress form shows counts every 100
 * items. The two triangle commands match each triangle's three vertices to nearby points, then
 * write extended data and recolour the triangle. The point repair command links each point to
 * vectors and height texts and writes that link as extended data. The face command recolours
 * picked 3DFACE entities. The delegates take no arguments, so the worker stores the current item
 * in CurrTrg, CurrPik or CurrObj first and then runs the delegate through MyFrm.Invoke. Each pass
 * stops early when MyFrm.Ext is set.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using obmevel.psm_knl;
using obmevel.psm_knl.psm_Global;
using milania;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using System.Windows.Forms;
using Application = Autodesk.AutoCAD.ApplicationServices.Application;

[assembly: Autodesk.AutoCAD.Runtime.CommandClass(typeof(BackgroundProcess.Commands))]
namespace BackgroundProcess
{
    public class Commands : IExtensionApplication
    {
        /// <summary>
        /// Set by the command that starts a triangle pass and read later by FinishedProcessing,
        /// where true selects colour index 1 and the red extended data name, and false selects
        /// colour index 6.
        /// </summary>
        private bool asRed;

        /// <summary>
        /// Static, so every command shares one progress form; its Ext flag is the stop request
        /// polled by the point and triangle loops.
        /// </summary>
        private static FrmProc MyFrm;

        /// <summary>
        /// Triangle handed from the worker loop to FinishedProcessing; it must be assigned before
        /// the Invoke that reads it.
        /// </summary>
        private psm_Kernel.piket CurrTrg;

        /// <summary>
        /// Point handed from Piket_Remont_process to Set_ref_piket through Invoke.
        /// </summary>
        private psm_Kernel.piket CurrPik;

        /// <summary>
        /// Database and document captured by the face command and used by process_SetColors on the
        /// worker thread.
        /// </summary>
        private Database ActiveDB;

        private Document Adoc;

        /// <summary>
        /// Entity handed to Set_Color_obj and passed to SetColor_ByHeight by reference, so that
        /// call may replace it.
        /// </summary>
        private object CurrObj;

        private delegate void FinishedProcessingDelegate();

        private delegate void SetColorDelegate();

        private delegate void SetrefpiketDelegate();

        /// <summary>
        /// Builds the shared form when the extension loads, so the point repair command, which does
        /// not check MyFrm for null, finds it already created.
        /// </summary>
        public void Initialize()
        {
            MyFrm = new FrmProc();
            MyFrm.CreateControl();
        }

        public void Terminate()
        {
        }

        [CommandMethod("psmBGP")]
        public void ProcessBackground()
        {
            // Must be set before the thread starts, because FinishedProcessing reads it for every
            // matched triangle.
            asRed = false;
            if (MyFrm == null)
            {
                MyFrm = new FrmProc();
            }
            // The form is reset and shown before the worker starts, so the worker can marshal
            // calls to it with Invoke.
            Thread thread = new Thread(BackgroundProcessTRG);
            MyFrm.ProgBar.Value = 0;
            MyFrm.Show();
            thread.Start();
        }

        [CommandMethod("psmBGP_RED")]
        public void ProcessBackground_RED()
        {
            // The red pass shares FinishedProcessing with the plain pass, and this flag is what
            // makes it choose red colour and the red extended data name.
            asRed = true;
            if (MyFrm == null)
            {
                MyFrm = new FrmProc();
            }
            Thread thread = new Thread(BackgroundProcessTRG_RED);
            MyFrm.ProgBar.Value = 0;
            MyFrm.Show();
            thread.Start();
        }

        [CommandMethod("psmFSetColors")]
        public void Process_Face_SetColors()
        {
            Adoc = Application.DocumentManager.MdiActiveDocument;
            ActiveDB = getDB();
            if (ActiveDB != null)
            {
                // The faces are picked with the prompt of the other face commands; nothing picked
                // starts no pass.
                PromptSelectionOptions opt = new PromptSelectionOptions();
                // The filter passes only entities whose DXF type is 3DFACE, so the stored
                // selection holds only faces.
                opt.MessageForAdding = "\nУкажите 3М-грань: ";
                PromptSelectionResult sel = Adoc.Editor.GetSelection(opt, new SelectionFilter(new[] { new TypedValue((int)DxfCode.Start, "3DFACE") }));
                // A cancelled prompt or an empty selection returns here, and the stored selection
                // from an earlier run is left unchanged.
                if (sel.Status != PromptStatus.OK || sel.Value == null || sel.Value.Count == 0) return;
                psm_Vars.SelectionFace = sel.Value;
                Thread thread = new Thread(process_SetColors);
                // This command builds a new form each time, instead of reusing the one kept in
                // MyFrm.
                MyFrm = new FrmProc();
                MyFrm.ProgBar.Value = 0;
                MyFrm.Show();
                thread.Start();
            }
        }

        /// <summary>
        /// Returns null when reading Adoc.Database throws, for example when Adoc is null, and the
        /// face command then does nothing.
        /// </summary>
        public Database getDB()
        {
            try
            {
                return Adoc.Database;
            }
            catch
            {
                return null;
            }
        }

        /// <summary>
        /// Locks the document, opens the entity for read in its own transaction and commits. If
        /// anything throws, for example when the object is not an Entity, it shows the message and
        /// returns null, and process_SetColors skips that id.
        /// </summary>
        public Entity getObjByID(ObjectId id, Database db, Document doc)
        {
            Entity result = null;
            try
            {
                using (DocumentLock documentLock = doc.LockDocument())
                {
                    using (Transaction transaction = db.TransactionManager.StartTransaction())
                    {
                        result = (Entity)transaction.GetObject(id, OpenMode.ForRead);
                        transaction.Commit();
                    }
                }
            }
            catch (System.Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
            return result;
        }

        /// <summary>
        /// Recolours every entity in the stored face selection, one Invoke per entity; it does
        /// nothing when no selection was stored. The form is hidden at the end.
        /// </summary>
        public void process_SetColors()
        {
            if (psm_Vars.SelectionFace != null)
            {
                ObjectId[] objectIds = (psm_Vars.SelectionFace as SelectionSet).GetObjectIds();
                // The maximum is the count of all ids, and num also counts ids that could not be
                // opened, so the bar keeps pace with the list.
                MyFrm.ProgBar.Maximum = objectIds.Count<ObjectId>();
                int num = 0;
                // WiteProces stays true only while the loop runs. It is not set when no selection
                // is stored.
                psm_Vars.WiteProces = true;
                foreach (ObjectId id in objectIds)
                {
                    Entity objByID = getObjByID(id, ActiveDB, Adoc);
                    if (objByID != null)
                    {
                        // Progress is written at ids 0, 100, 200 and so on, so with 250 ids the
                        // label last shows 200.
                        if (num % 100 == 0)
                        {
                            MyFrm.label1.Text = "Обработано " + num + " объектов";
                            MyFrm.ProgBar.Value = num;
                        }
                        // Set_Color_obj takes no arguments, so the entity is passed through
                        // CurrObj before the call.
                        CurrObj = objByID;
                        if (MyFrm.InvokeRequired)
                        {
                            MyFrm.Invoke(new SetColorDelegate(Set_Color_obj));
                        }
                        else
                        {
                            Set_Color_obj();
                        }
                    }
                    num++;
                }
                psm_Vars.WiteProces = false;
            }
            // Runs even when no selection was stored, so the form is always hidden at the end.
            MyFrm.Invoke(new MethodInvoker(MyFrm.Hide));
        }

        private void Set_Color_obj()
        {
            obmevel.psm_knl.psm_User.functions.SetColor_ByHeight(ref CurrObj);
        }

        [CommandMethod("PsmRemontPiket")]
        public void Process_piket_remont()
        {
            // Uses MyFrm with no null check and relies on Initialize having created it.
            Thread thread = new Thread(Piket_Remont_process);
            MyFrm.ProgBar.Value = 0;
            MyFrm.Show();
            thread.Start();
        }

        /// <summary>
        /// For every point in mggtPiketsAll, finds the vectors that match it in 2D. For each
        /// vector, it finds the black height texts that match the vector's base point. MasterH 0
        /// fills the first vector and text pair and MasterH 1 fills the second. A later match
        /// overwrites an earlier one. The result is written as extended data on the point's entity.
        /// </summary>
        private void Piket_Remont_process()
        {
            int num = 0;
            // The bar maximum is the full point count. A break on Ext leaves the bar short of it.
            MyFrm.ProgBar.Maximum = psm_Vars.mggtPiketsAll.Count<psm_Kernel.piket>();
            using (List<psm_Kernel.piket>.Enumerator enumerator = psm_Vars.mggtPiketsAll.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    psm_Kernel.piket p = enumerator.Current;
                    // Assigned before the stop check, so Set_ref_piket always sees the point of
                    // the current step.
                    CurrPik = p;
                    if (MyFrm.Ext)
                    {
                        break;
                    }
                    if (num % 100 == 0)
                    {
                        MyFrm.label1.Text = "Обработано " + num + " отметок";
                        MyFrm.ProgBar.Value = num;
                    }
                    IEnumerable<psm_Kernel.piket> vectors = psm_Vars.Source_Piket_Vectors.Cast<psm_Kernel.piket>();
                    IEnumerable<psm_Kernel.piket> enumerable;
                    if ((enumerable = vectors.Where(delegate(psm_Kernel.piket Ln)
                    {
                        // Compares positions only in 2D, through PntEqual2D with arguments 3 and
                        // 0.0.
                        return p.PntEqual2D(Ln, 3, 0.0);
                    })) != null)
                    {
                        using (IEnumerator<psm_Kernel.piket> enumerator2 = enumerable.GetEnumerator())
                        {
                            while (enumerator2.MoveNext())
                            {
                                psm_Kernel.piket pik_v = enumerator2.Current;
                                IEnumerable<psm_Kernel.piket> texts = psm_Vars.Source_PiketHVal_Black.Cast<psm_Kernel.piket>();
                                IEnumerable<psm_Kernel.piket> enumerable2;
                                // Texts are matched against the vector's base point, with argument
                                // 1 instead of the 3 used for the vector match.
                                if ((enumerable2 = texts.Where((psm_Kernel.piket txt) => pik_v.GetBase().PntEqual2D(txt, 1, 0.0))) != null)
                                {
                                    foreach (psm_Kernel.piket current in enumerable2)
                                    {
                                        // A MasterH other than 0 or 1 fills neither slot.
                                        if (pik_v.MasterH == 0)
                                        {
                                            CurrPik.ID_vector1 = pik_v.ID;
                                            CurrPik.IDtext1 = current.ID;
                                        }
                                        if (pik_v.MasterH == 1)
                                        {
                                            CurrPik.ID_vector2 = pik_v.ID;
                                            CurrPik.IDtext2 = current.ID;
                                        }
                                    }
                                }
                            }
                        }
                        if (MyFrm.InvokeRequired)
                        {
                            MyFrm.Invoke(new SetrefpiketDelegate(Set_ref_piket));
                        }
                        else
                        {
                            Set_ref_piket();
                        }
                    }
                    num++;
                }
            }
            // Ext is cleared before the form is hidden, so the next run does not stop at once.
            // The forms belong to the thread that runs the message loop, so this worker hides and
            // shows them through Invoke.
            MyFrm.Ext = false;
            MyFrm.Invoke(new MethodInvoker(MyFrm.Hide));
            if (obmevel.psm_knl.psm_acad_Global.Fmain_ != null)
            {
                MyFrm.Invoke(new MethodInvoker(((Form)obmevel.psm_knl.psm_acad_Global.Fmain_).Show));
            }
        }

        /// <summary>
        /// Uses the document that is active when the Invoke runs, not one captured when the command
        /// started.
        /// </summary>
        private void Set_ref_piket()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            acadnet_Piket_SetXdata(ref CurrPik, ref doc);
        }

        /// <summary>
        /// Writes seven values: a registered application name, the two heights as reals (-1.0
        /// stands for a missing H1 or H2), and the four linked vector and text IDs as strings. The
        /// target is the entity whose hex handle is p.ID.
        /// </summary>
        public void acadnet_Piket_SetXdata(ref psm_Kernel.piket p, ref Document doc)
        {
            double h1 = -1.0;
            double h2 = -1.0;
            if (p.H1 != null)
            {
                h1 = p.H1.H;
            }
            if (p.H2 != null)
            {
                h2 = p.H2.H;
            }
            int[] dataType = new int[]
            {
                (int)DxfCode.ExtendedDataRegAppName,
                (int)DxfCode.ExtendedDataReal,
                (int)DxfCode.ExtendedDataReal,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString
            };
            object[] data = new object[]
            {
                "ОТМЕТКА v 3.0",
                h1,
                h2,
                p.ID_vector1,
                p.ID_vector2,
                p.IDtext1,
                p.IDtext2
            };
            acadnet_primitive_write_Xdata(p.ID, dataType, data, ref doc);
        }

        /// <summary>
        /// Same layout as acadnet_Piket_SetXdata. Only the application name written first differs.
        /// </summary>
        public void acadnet_RedPiket_SetXdata(ref psm_Kernel.piket p, ref Document doc)
        {
            double h1 = -1.0;
            double h2 = -1.0;
            if (p.H1 != null)
            {
                h1 = p.H1.H;
            }
            if (p.H2 != null)
            {
                h2 = p.H2.H;
            }
            int[] dataType = new int[]
            {
                (int)DxfCode.ExtendedDataRegAppName,
                (int)DxfCode.ExtendedDataReal,
                (int)DxfCode.ExtendedDataReal,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString,
                (int)DxfCode.ExtendedDataAsciiString
            };
            object[] data = new object[]
            {
                "ОТМ.ПЛ v3.0",
                h1,
                h2,
                p.ID_vector1,
                p.ID_vector2,
                p.IDtext1,
                p.IDtext2
            };
            acadnet_primitive_write_Xdata(p.ID, dataType, data, ref doc);
        }

        /// <summary>
        /// For each triangle in Treangles, it takes the three vertices: the triangle itself, its
        /// base, and its base's base. Candidate points are those from mggtPiketsAll inside the
        /// rectangle returned by ClientRect(1.01). Each candidate equal in 2D to a vertex gives
        /// that vertex its ID. After three matches the triangle is written and recoloured.
        /// </summary>
        private void BackgroundProcessTRG()
        {
            int num = 0;
            // The maximum is set from the worker thread before any item is processed.
            MyFrm.ProgBar.Maximum = psm_Vars.Treangles.Count<psm_Kernel.piket>();
            using (List<psm_Kernel.piket>.Enumerator enumerator = psm_Vars.Treangles.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    psm_Kernel.piket trg = enumerator.Current;
                    if (MyFrm.Ext)
                    {
                        break;
                    }
                    CurrTrg = trg;
                    if (num % 100 == 0)
                    {
                        MyFrm.label1.Text = "Обработано " + num + " треугольников";
                        MyFrm.ProgBar.Value = num;
                    }
                    psm_Kernel.piket[] t3 = new psm_Kernel.piket[]
                    {
                        CurrTrg,
                        CurrTrg.GetBase(),
                        CurrTrg.GetBase().GetBase()
                    };
                    int Count = 0;
                    // Restricts matching to points inside this rectangle, so each candidate is
                    // compared with three vertices only, not every point with every triangle.
                    psm_Kernel.piket CR = trg.ClientRect(1.01);
                    IEnumerable<psm_Kernel.piket> allPikets = psm_Vars.mggtPiketsAll.Cast<psm_Kernel.piket>();
                    IEnumerable<psm_Kernel.piket> Aroundpiket;
                    // The Where query runs twice, once for Count and once in the foreach below.
                    // Fewer than three candidates skips the triangle.
                    if ((Aroundpiket = allPikets.Where((psm_Kernel.piket pik) => CR.InRect(pik))) != null && Aroundpiket.Count<psm_Kernel.piket>() >= 3)
                    {
                        foreach (psm_Kernel.piket r in Aroundpiket)
                        {
                            for (int i = 0; i < t3.Length; i++)
                            {
                                psm_Kernel.piket t = t3[i];
                                // A candidate stops at the first vertex it equals. Count counts
                                // matching candidates, not distinct vertices.
                                if (r.PntEqual2D(t, 3, 0.0))
                                {
                                    t.ID = r.ID;
                                    Count++;
                                    break;
                                }
                            }
                            // Once three matches are found, FinishedProcessing runs for this
                            // triangle and the remaining candidates are skipped.
                            if (Count == 3)
                            {
                                if (MyFrm.InvokeRequired)
                                {
                                    MyFrm.Invoke(new FinishedProcessingDelegate(FinishedProcessing));
                                }
                                else
                                {
                                    FinishedProcessing();
                                }
                                break;
                            }
                        }
                    }
                    num++;
                }
            }
            // Ext is cleared before hiding, so the next run does not stop at its first triangle.
            MyFrm.Ext = false;
            MyFrm.Invoke(new MethodInvoker(MyFrm.Hide));
            if (obmevel.psm_knl.psm_acad_Global.Fmain_ != null)
            {
                MyFrm.Invoke(new MethodInvoker(((Form)obmevel.psm_knl.psm_acad_Global.Fmain_).Show));
            }
        }

        /// <summary>
        /// Same steps as BackgroundProcessTRG, but it takes triangles from RedTreangles and
        /// candidates from RedPiketsAll. The command sets asRed true first, so FinishedProcessing
        /// writes the red name and colour index 1.
        /// </summary>
        private void BackgroundProcessTRG_RED()
        {
            int num = 0;
            MyFrm.ProgBar.Maximum = psm_Vars.RedTreangles.Count<psm_Kernel.piket>();
            using (List<psm_Kernel.piket>.Enumerator enumerator = psm_Vars.RedTreangles.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    psm_Kernel.piket trg = enumerator.Current;
                    if (MyFrm.Ext)
                    {
                        break;
                    }
                    CurrTrg = trg;
                    if (num % 100 == 0)
                    {
                        MyFrm.label1.Text = "Обработано " + num + " треугольников";
                        MyFrm.ProgBar.Value = num;
                    }
                    psm_Kernel.piket[] t3 = new psm_Kernel.piket[]
                    {
                        CurrTrg,
                        CurrTrg.GetBase(),
                        CurrTrg.GetBase().GetBase()
                    };
                    int Count = 0;
                    psm_Kernel.piket CR = trg.ClientRect(1.01);
                    IEnumerable<psm_Kernel.piket> allPikets = psm_Vars.RedPiketsAll.Cast<psm_Kernel.piket>();
                    IEnumerable<psm_Kernel.piket> Aroundpiket;
                    // As in the plain pass, fewer than three points in the rectangle skips the
                    // triangle.
                    if ((Aroundpiket = allPikets.Where((psm_Kernel.piket pik) => CR.InRect(pik))) != null && Aroundpiket.Count<psm_Kernel.piket>() >= 3)
                    {
                        foreach (psm_Kernel.piket r in Aroundpiket)
                        {
                            for (int i = 0; i < t3.Length; i++)
                            {
                                psm_Kernel.piket t = t3[i];
                                if (r.PntEqual2D(t, 3, 0.0))
                                {
                                    t.ID = r.ID;
                                    Count++;
                                    break;
                                }
                            }
                            // Three matches send this red triangle to FinishedProcessing.
                            if (Count == 3)
                            {
                                if (MyFrm.InvokeRequired)
                                {
                                    MyFrm.Invoke(new FinishedProcessingDelegate(FinishedProcessing));
                                }
                                else
                                {
                                    FinishedProcessing();
                                }
                                break;
                            }
                        }
                    }
                    num++;
                }
            }
            MyFrm.Ext = false;
            MyFrm.Invoke(new MethodInvoker(MyFrm.Hide));
            if (obmevel.psm_knl.psm_acad_Global.Fmain_ != null)
            {
                MyFrm.Invoke(new MethodInvoker(((Form)obmevel.psm_knl.psm_acad_Global.Fmain_).Show));
            }
        }

        /// <summary>
        /// Writes the triangle's extended data first. It then reopens the triangle by its hex
        /// handle ID_trg and sets colour index 1 for red or 6 otherwise. For example, ID_trg "2A"
        /// parses to handle 42.
        /// </summary>
        private void FinishedProcessing()
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            acadnet_Treang_SetXdata(ref CurrTrg, asRed, ref doc);
            Database database = doc.Database;
            using (doc.LockDocument())
            {
                using (Transaction transaction = doc.Database.TransactionManager.StartTransaction())
                {
                    BlockTable blockTable = (BlockTable)transaction.GetObject(doc.Database.BlockTableId, OpenMode.ForRead);
                    // Model space is opened for write, but only the triangle entity is changed
                    // below.
                    BlockTableRecord obj = (BlockTableRecord)transaction.GetObject(blockTable[BlockTableRecord.ModelSpace], OpenMode.ForWrite);
                    long value = Convert.ToInt64(CurrTrg.ID_trg, 16);
                    Handle handle = new Handle(value);
                    ObjectId objectId = database.GetObjectId(false, handle, 0);
                    // The last argument, true, forces the entity open even when its layer is
                    // locked.
                    Entity entity = (Entity)transaction.GetObject(objectId, OpenMode.ForWrite, false, true);
                    if (entity != null)
                    {
                        entity.UpgradeOpen();
                        if (asRed)
                        {
                            entity.ColorIndex = 1;
                        }
                        else
                        {
                            entity.ColorIndex = 6;
                        }
                    }
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Group codes pair with the values in order. 1001 is the application name, each 1000
        /// string holds a vertex ID, and each 1070 16-bit integer holds that vertex's MasterH. The
        /// last 1070 holds ManualAdd.
        /// </summary>
        public void acadnet_Treang_SetXdata(ref psm_Kernel.piket trg, bool flRed, ref Document doc)
        {
            int[] dataType = new int[]
            {
                1001,
                1000,
                1070,
                1000,
                1070,
                1000,
                1070,
                1070
            };
            object[] data = new object[]
            {
                flRed ? "ЭЛ.ПОВ.ПЛ." : "ЭЛ.ПОВ.",
                trg.ID,
                trg.MasterH,
                trg.@base.ID,
                trg.@base.MasterH,
                trg.@base.@base.ID,
                trg.@base.@base.MasterH,
                Convert.ToInt16(trg.ManualAdd)
            };
            acadnet_primitive_write_Xdata(trg.ID_trg, dataType, data, ref doc);
        }

        /// <summary>
        /// H is a hexadecimal handle string. dataType and data must have the same length, and
        /// data[0] must be the string application name. Any failure inside the try is ignored, and
        /// the transaction is still committed, so nothing is reported.
        /// </summary>
        public void acadnet_primitive_write_Xdata(string H, int[] dataType, object[] data, ref Document doc)
        {
            Database database = doc.Database;
            using (doc.LockDocument())
            {
                using (Transaction transaction = database.TransactionManager.StartTransaction())
                {
                    try
                    {
                        long value = Convert.ToInt64(H, 16);
                        Handle handle = new Handle(value);
                        ObjectId objectId = database.GetObjectId(false, handle, 0);
                        DBObject dBObject = transaction.GetObject(objectId, OpenMode.ForWrite, false, false);
                        ResultBuffer resultBuffer = new ResultBuffer();
                        // Each value is paired with the group code at the same index. A longer
                        // data array would throw on dataType[index] and be ignored by the catch.
                        for (int index = 0; index <= data.Length - 1; index++)
                        {
                            resultBuffer.Add(new TypedValue(dataType[index], data[index]));
                        }
                        string name = (string)data[0];
                        // The name is registered before XData is assigned, because AutoCAD rejects
                        // extended data whose application name is not in the RegApp table.
                        acadnet_Table_AddRegAppRec(name, ref doc);
                        if (!dBObject.IsWriteEnabled)
                        {
                            dBObject.UpgradeOpen();
                        }
                        dBObject.XData = resultBuffer;
                    }
                    catch{}
                    transaction.Commit();
                }
            }
        }

        /// <summary>
        /// Adds a RegApp record only when the name is missing, so repeated calls with the same name
        /// leave a single record. The table is opened for write only when a record is added.
        /// </summary>
        public void acadnet_Table_AddRegAppRec(string name, ref Document doc)
        {
            Database database = doc.Database;
            using (doc.LockDocument())
            {
                using (Transaction transaction = database.TransactionManager.StartTransaction())
                {
                    RegAppTable regAppTable = (RegAppTable)transaction.GetObject(database.RegAppTableId, OpenMode.ForRead, false);
                    if (!regAppTable.Has(name))
                    {
                        regAppTable.UpgradeOpen();
                        RegAppTableRecord regAppTableRecord = new RegAppTableRecord();
                        regAppTableRecord.Name = name;
                        regAppTable.Add(regAppTableRecord);
                        transaction.AddNewlyCreatedDBObject(regAppTableRecord, true);
                    }
                    transaction.Commit();
                }
            }
        }
    }
}
