/*
 * Lists and detaches external references in the active drawing, with each database step carried
 * out under a document lock. getlist_attch collects the ids of xref block definitions and fills a
 * caller's list with their paths in the same order. Xref_delete detaches a given list of ids, so
 * ids from getlist_attch can be passed to it directly.
 */
using System;
using System.Collections.Generic;

using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Geometry;
using Microsoft.Win32;

using AcadDB = Autodesk.AutoCAD.DatabaseServices;
using AcadAp = Autodesk.AutoCAD.ApplicationServices.Application;
using AcadGe = Autodesk.AutoCAD.Geometry;
using AcadRun = Autodesk.AutoCAD.Runtime;
using AcadED = Autodesk.AutoCAD.EditorInput;

using System.Windows;


using obmevel.psm_knl;
using obmevel.pcad_comm;
using System.Windows.Forms;

namespace milania
{
    public partial class psm_connamds_F
    {
        /// <summary>
        /// Returns the ids of xref block records whose name contains filterName, or of all xrefs
        /// when filterName is empty; Names is cleared and refilled with their file paths, index for
        /// index with the returned ids. A null Names or no active document gives null.
        /// </summary>
        public List<ObjectId> getlist_attch(string filterName, ref List<string> Names)
        {
            if (Names == null)
            {
                return null;
            }

            Names.Clear();
            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null)
            {
                return null;
            }

            List<ObjectId> ids = new List<ObjectId>();
            Database db = doc.Database;

            using(Autodesk.AutoCAD.ApplicationServices.DocumentLock doclock = doc.LockDocument())
            {
                // Records are opened with Open rather than through a transaction, and each using
                // block disposes of its object after the read.
                using (BlockTable btbl = db.BlockTableId.Open(OpenMode.ForRead) as BlockTable)
                {
                    foreach (ObjectId oid in btbl)
                    {
                        using (BlockTableRecord btr = oid.Open(OpenMode.ForRead) as BlockTableRecord)
                        {
                            if (btr.IsFromExternalReference == true )
                            {
                                if (filterName == "")
                                {
                                    Names.Add(btr.PathName);
                                    ids.Add(oid);
                                }
                                else
                                    if(btr.Name.IndexOf(filterName) != -1)
                                {
                                    Names.Add(btr.PathName);
                                    ids.Add(oid);
                                }
                            }                          
                        }
                    }
                }
            }
            return ids;
        }

        /// <summary>
        /// Detaches each id in turn under a single document lock; a null list or no active document
        /// makes it return without changes.
        /// </summary>
        public void Xref_delete(List<ObjectId> idsXref)
        {
            if (idsXref == null)
            {
                return;
            }

            Autodesk.AutoCAD.ApplicationServices.Document doc = Autodesk.AutoCAD.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument;
            if (doc == null)
            {
                return;
            }

                      
            Database db = doc.Database;

            using (Autodesk.AutoCAD.ApplicationServices.DocumentLock doclock = doc.LockDocument())
            {
                foreach(ObjectId oid in idsXref)
                {
                    db.DetachXref(oid);
                }
            } 
        }
    }
}
