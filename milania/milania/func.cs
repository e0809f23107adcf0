/*
 * Chooses a marking and a diameter for a well from its type, a height and two pipe diameters. It
 * also keeps a database of named solution groups in an XML resource file, held in the shared
 * Global.PS_DB_CS. open fills that database from the file and falls back to an empty one on any
 * error; save writes it back in code page 1251. Each group lists the network types it serves and
 * its user solutions, and each solution holds a list of materials.
 */
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.Runtime;
using System;
using System.Collections.Generic;
using System.IO;

using System.Windows.Forms;


using obmevel.psm_knl;

using System.Xml.Serialization;
namespace milania
{

    public static class psm_contructor_colodec
    {
        public struct dataCol
        {
            string marka;

            List<string> Elements;

            int Diam;

            public dataCol(string name, List<string> elems, int DK)
            {

                marka = name;
                Elements = elems;
                Diam = DK;

            }



        }
        /// <summary>
        /// Types 1 and 3 read Diams[1] (type 1 also Diams[0]) and type 2 reads Diams[0], so the
        /// array needs two entries for types 1 and 3. Only types 1 to 4 get a suffix; any other
        /// type leaves "КС" with no hyphen.
        /// </summary>
        public static dataCol SelectColodec( int[] Diams,int type,int h)
        {
            string nm = "КС";
            if (type == 1) nm += "Л-";
            if (type == 2) nm += "П-";
            if (type == 3) nm += "У1-";
            if (type == 4) nm += "У2-";

            // The base is 700, or 1000 above h 900, and the type rules can only raise it. Example:
            // type 1, h 950, Diams {500, 700} gives 1000, then 1500 since 700 > 600.
            int dk=700;
            if (h > 900) dk = 1000;
            if (type == 1)
            {
                if (Diams[1] > 600) dk = 1500;
                if (Diams[0] > 900) dk = 2000;

            }
            if (type == 2)
            {
                if (Diams[0] > 350) dk = 1500;
                if (Diams[0] > 700) dk = 2000;
            }
            if (type == 3)
            {
                // For type 3, Diams[1] of 500 or 600 to 700 gives 1500. Anything above 700 ends
                // at 2000 via the next rule, so 650 gives 1500.
                if ((Diams[1] >= 600) && (Diams[1] <= 700)) dk = 1500;
                else
                    if ((Diams[1] == 500) && (Diams[1] > 400)) dk = 1500;
                if (Diams[1] > 700) dk = 2000;
            }

            List<string> a = new List<string>();
            return new dataCol(nm, a, dk);
        }
}

    public static class psm_db_Manager
    {


        


        public static string fileName()
        {
            string s = psm_function_system._sys_GetAppPathWork(true) + "\\RESOURCES\\";
            return s + "psm_constr.xml";
        }
        public static void save()
        {
            XmlSerializer formatter = new XmlSerializer(typeof(psm_DataBase_contruction));
            // FileMode.Create truncates an existing file, so the whole database is rewritten each
            // time.
            using (FileStream fs = new FileStream(fileName(), FileMode.Create))
            {
                System.Xml.XmlTextWriter writer = new System.Xml.XmlTextWriter(fs, System.Text.Encoding.GetEncoding(1251));


                formatter.Serialize(writer, Global.PS_DB_CS);
            }
        }

        /// <summary>
        /// After any exception this shows the message, keeps Global.PS_DB_CS or substitutes an
        /// empty database, and returns true. It returns false only when deserialization yields
        /// null. With OpenOrCreate a missing file is created empty, fails to parse, and lands in
        /// that fallback.
        /// </summary>
        public static bool open()
        {
            bool res = false;
      
            try
            {
                XmlSerializer formatter = new XmlSerializer(typeof(psm_DataBase_contruction));
                using (FileStream fs = new FileStream(fileName(), FileMode.OpenOrCreate))
                {
                    System.Xml.XmlTextReader writer = new System.Xml.XmlTextReader(fs);
                    // With no resolver, external DTDs and entities named in the file are not
                    // fetched.
                    writer.XmlResolver = null;
                    Global.PS_DB_CS = ((psm_DataBase_contruction)formatter.Deserialize(writer));
                    res = (Global.PS_DB_CS != null);

                }
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Ошибка 778 "+ex.Message);
                if (Global.PS_DB_CS == null) Global.PS_DB_CS = new psm_DataBase_contruction();
                res = true;
            }
            return res;
        }
      

    }
   
    [Serializable]
    public class psm_DataBase_contruction
    {
        
        public List<psm_SolGroupe> Groups { get; set; }

        /// <summary>
        /// XmlSerializer calls this constructor before filling Groups, so a file with no groups
        /// still gives an empty, non-null list.
        /// </summary>
        public psm_DataBase_contruction() {       
            if (Groups == null) Groups = new List<psm_SolGroupe>();         
        }
      
    }





    [Serializable]
    public class psm_SolGroupe
    {
      
        public HashSet<string> NetWorkName { get; set; }
        public string GName { get; set; }

        public List<Psm_User_Contructor> solutions { get; set; }

        public bool isUsedForSolution(string typeComm)
        {
            return NetWorkName.Contains(typeComm);

        }
        public psm_SolGroupe()
        {
        }
        /// <summary>
        /// Seeds the network set with one type; solutions stays unassigned, so it must be set
        /// before Add or Remove.
        /// </summary>
        public psm_SolGroupe(string Name,string NetType)
        {
            NetWorkName = new HashSet<string>();
            NetWorkName.Add(NetType);
            GName = Name;
        }

        public void Add(Psm_User_Contructor sol)
        {
            solutions.Add(sol);
        }

        /// <summary>
        /// Psm_User_Contructor does not override Equals, so this removes the first entry that is
        /// the same instance.
        /// </summary>
        public void Remove(Psm_User_Contructor sol)
        {
            solutions.Remove(sol);
        }
    }

    [Serializable]
    public class Psm_User_Contructor
    {
       
        public List<psm_Kernel.Colodec_Izdelie> maters { get; set; }
        public string SName { get; set; }

        public Psm_User_Contructor()
        {
        }

        /// <summary>
        /// Keeps the caller's list itself, so later changes to it show up here.
        /// </summary>
        public Psm_User_Contructor(string Name, List<psm_Kernel.Colodec_Izdelie> _maters)
        {
            SName = Name;
            maters = _maters;
        }
    }



 }
