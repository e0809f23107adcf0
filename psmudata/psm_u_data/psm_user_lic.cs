using System;
using System.Collections.Generic;
using System.IO;
namespace psm_u_data
{
    /// <summary>
    /// Binary layout: an int32 seat count, then opf, name and typelic, then each typecomm entry.
    /// Each string is an int32 length followed by one int32 per char. function.open reads this
    /// order back.
    /// </summary>
    [Serializable]
    public class psm_user_lic
    {

        private int _lic;

        /// <summary>
        /// "комм"-коммерческий или "демо"-демонстрационный
        /// </summary>
        public string typelic;

        /// <summary>
        /// Название организации-владельца данной лицензии
        /// </summary>
        public string opf;

        /// <summary>
        /// к-во допустимых сессий при одновременной работе пользователей
        /// </summary>
        public int lic {
            // lmGlobalData.GET_ID_ORG also returns this value as the organisation number.
            get
            {
                return _lic;
            }
            set
            {
                _lic = value;
            }
        } 

        /// <summary>
        /// Имя пользователя
        /// </summary>
        public string name;

        /// <summary>
        /// названия типов конструкции (полотна)
        /// </summary>
        public List< string > typecomm;

        /// <summary>
        /// Признак того что данные не были сохранены
        /// используется для реализации сетевого размещения лиценции
        /// </summary>
        [NonSerialized]
        public bool isSaved;

        /// <summary>
        /// Путь к файлу параметров
        /// </summary>
        [NonSerialized]
        public string fileName;

        /// <summary>
        /// Parameterless constructor. It starts typecomm empty so save and LOAD_TYPECOMM can
        /// iterate it.
        /// </summary>
        public psm_user_lic()
        {
            typecomm= new List<string>();
        }

        public psm_user_lic(int lic, string opf, string name, string typelic)
        {
            this.name = name;
            this.opf = opf;
            this.typelic = typelic;
            this.lic = lic;
            typecomm = new List<string>();
        }

       /// <summary>
       /// An empty argument means the fileName field is used. That field is NonSerialized and is
       /// not set by the loaders shown here.
       /// </summary>
       public void save(string filename = "")
       {
           string fn;
           if (filename == "") fn = fileName; else fn = filename;         
           // OpenOrCreate without truncation leaves old trailing bytes when the new content is
           // shorter. The reader stops at the first empty or unreadable string.
           using (BinaryWriter binWriter = new
               BinaryWriter(File.Open(fn, FileMode.OpenOrCreate)))
           {
               binWriter.Write(_lic);
               WriteStr(opf,binWriter);
               WriteStr(name, binWriter);
               WriteStr(typelic, binWriter);
               // No count is written. The reader stops at the first empty string, so an empty
               // typecomm entry ends the list early on reload.
               foreach (string s in typecomm) WriteStr(s,binWriter); 
           };
       }

    

       public void WriteStr(string str,BinaryWriter bw)
       {

           // A null string throws here.
           bw.Write(str.Length);
           foreach (char c in str) bw.Write(Convert.ToInt32(c)); 
       }


    }
}
