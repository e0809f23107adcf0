/*
 * Keeps the list of workers holding concurrent license seats and caps it at a count read from a
 * license file. The constructor makes sure lmGlobalData.sett is loaded, reads the seat count for
 * the current organisation id, and sets the worker-list file under PathSrv. QueryWork checks the
 * license file, drops idle workers, and then renews an existing worker or adds a new one. Every
 * change to works is persisted through save with BinaryFormatter, and load reads the list back
 * through LmTypeBinder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using psm_u_data;
using System.IO;
using System.Reflection;
using System.Runtime.Serialization.Formatters.Binary;
using System.Windows.Forms;


namespace psm_u_data
{
    public class Lcm
    {
        /// <summary>
        /// Builds two 32-bit values byte by byte from fixed positions in the buffer. When one of
        /// the first four buffer bytes is 255, the matching byte of each incoming value is kept
        /// instead. A file shorter than the largest offset makes the indexing throw; LicCount
        /// catches that, and QueryWork passes it on.
        /// </summary>
        private void GetFromBuffer(byte[] buff, ref uint OrgID, ref uint cnt)
        {
            uint[] OffsetOrgID = { 17, 1228, 3675, 1903 };
            uint[] OffsetCountLic = { 47, 524, 564, 4567 };
            byte[] bOrg = BitConverter.GetBytes(OrgID);
            byte[] bC = BitConverter.GetBytes(cnt);

            if (buff[0] != 255) bOrg[0] = buff[OffsetOrgID[0]];
            if (buff[1] != 255) bOrg[1] = buff[OffsetOrgID[1]];
            if (buff[2] != 255) bOrg[2] = buff[OffsetOrgID[2]];
            if (buff[3] != 255) bOrg[3] = buff[OffsetOrgID[3]];

            if (buff[0] != 255) bC[0] = buff[OffsetCountLic[0]];
            if (buff[1] != 255) bC[1] = buff[OffsetCountLic[1]];
            if (buff[2] != 255) bC[2] = buff[OffsetCountLic[2]];
            if (buff[3] != 255) bC[3] = buff[OffsetCountLic[3]];
            OrgID = BitConverter.ToUInt32(bOrg, 0);
            cnt = BitConverter.ToUInt32(bC, 0);
        }

        /// <summary>
        /// Returns true only when the id read from the file equals OrgID and the read count is
        /// non-zero. cnt changes only in that case. A missing or unreadable file returns false.
        /// </summary>
        private bool getFileLic(uint OrgID, ref uint cnt, string PathSrv)
        {
            string fn = lmGlobalData.LicFileName(PathSrv);
            byte[] buff = new byte[5120];
            try
            {
                using (FileStream fs1 =
                new FileStream(fn, FileMode.Open))
                {
                    using (BinaryReader br = new BinaryReader(fs1,
                                            Encoding.Default))
                    {
                        buff = br.ReadBytes(5120);
                    }
                }
            }
            catch
            {
                return false;
            }
            uint corgid = 0;
            uint ccnt = 0;
            GetFromBuffer(buff, ref corgid, ref ccnt);
            if (OrgID != corgid) return false;
            if (ccnt != 0) cnt = ccnt;
            if (ccnt == 0) return false;
            return true;
        } 

        private int _LicCount;
        /// <summary>
        /// Количество лицензий
        /// </summary>
        /// <returns></returns>
        public int LicCount(string PathSrv)
        {
            _LicCount = 0;
            try
            {
                uint IdOrg = lmGlobalData.GET_ID_ORG();
                uint cnt = 0;
                if (getFileLic(IdOrg, ref cnt, PathSrv))
                    _LicCount = (int)cnt;
            }
            catch
            {
            }
            return _LicCount;
        }

        /// <summary>
        /// Path of the worker-list file.
        /// </summary>
        private string ServerName;

        public List<Worker> works;
        /// <summary>
        /// When the settings fail to load, it returns before the count, ServerName and works are
        /// set, so works stays null. Otherwise works starts empty, and load replaces it from the
        /// file.
        /// </summary>
        public Lcm(string PathSrv)
        {
            string err = "";
            if (psm_u_data.lmGlobalData.sett == null)
                if (!psm_u_data.lmGlobalData.loadSettings(ref err, PathSrv))
                {
                    MessageBox.Show("Не могу загрузить или инициализировать настройки." + '\n' + err);
                    return;
                }
                    
            _LicCount = LicCount(PathSrv);        
            ServerName = PathSrv + "\\data.plmt";
            works = new List<Worker>();            
        } 
         
        /// <summary>
        /// Returns whether the id was found, whatever save returns.
        /// </summary>
        public bool SendMessageUse(string id)
        {
            if (id == null) return false;
            var wrk = find(id);                        
            if (wrk != null)
            {
                wrk.LastUse = System.DateTime.Now;
                save();
            }
            return wrk != null;            
        }

        /// <summary>
        /// Compares through id.ToString() against the given string.
        /// </summary>
        public Worker find(string id)
        {            
            return works.Find(x => x.id.ToString() == id);
        }


        /// <summary>
        /// RemoveByTime runs before the lookup so that expired entries can free a seat. A worker
        /// already in the list is renewed without counting against the cap. The cap is the
        /// _LicCount read at construction, not the cnt just read.
        /// </summary>
        public bool QueryWork(uint OrgId, 
            Worker w, string PathSrv)
        {
            uint cnt = 0;
            if (!getFileLic( OrgId, ref cnt, PathSrv))
                    return false;
            
            RemoveByTime();            
            var wrk = find(w.id.ToString()); 
            if (wrk!= null)
            {
                wrk.LastUse = System.DateTime.Now;
                return save();
            }

            if (works.Count == _LicCount)                           
                return false;                                
            return add(w);            
        }

        /// <summary>
        /// Treats a worker as idle after TimeWork minutes, converted to seconds for LenTime. It
        /// removes at most one worker per call, and only while the list is at or above the cap. For
        /// example, with a cap of 3 and two idle workers, nothing is removed.
        /// </summary>
        public bool RemoveByTime()
        { 
            var ToRem= works.FindAll(x => x.LenTime() >
                psm_u_data.lmGlobalData.sett.TimeWork*60);
            if (ToRem != null)
                foreach (Worker w in ToRem)
                {
                    if (works.Count < _LicCount ) return false;
                    if (works.Remove(w)) return save();                    
                }
            return false;
        }

        /// <summary>
        /// Saves only when the list actually shrank; otherwise it returns false.
        /// </summary>
        public bool RemoveWork(string id)
        {
            if (id == null) return false;
            int LwasBegin = works.Count;
            var wrk = find(id);
            if (wrk != null)  works.Remove(wrk);
            if (LwasBegin > works.Count)
                return save();                
            return false;
        }

        /// <summary>
        /// Adds without checking for duplicates; QueryWork uses find before calling this.
        /// </summary>
        public bool add(Worker w) 
        {
            if (works == null) works = new List<Worker>();
            works.Add(w);
            return save();
             
        }

        /// <summary>
        /// OpenOrCreate creates an empty file when none exists. Deserialising it then throws, the
        /// message is shown, and the current list is written out instead.
        /// </summary>
        public bool load()
        {       
            try
            {
                using (FileStream fs = new FileStream(ServerName, FileMode.OpenOrCreate))
                {
                    var formatter = new BinaryFormatter();
                    formatter.Binder = new LmTypeBinder();
                    works = (List<Worker>)formatter.Deserialize(fs);
                }
                return File.Exists(ServerName) && works != null;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
                return save();
            }
        }

        /// <summary>
        /// Creates the settings' PathServer directory, but writes to ServerName. The result only
        /// reports whether the file exists afterwards.
        /// </summary>
        public bool save()
        {            
            if (!Directory.Exists(psm_u_data.lmGlobalData.sett.PathServer))
                Directory.CreateDirectory(psm_u_data.lmGlobalData.sett.PathServer);            
            bool b;
            try
            {
                using (FileStream fs = new FileStream(ServerName, FileMode.OpenOrCreate))
                {
                    var formatter = new BinaryFormatter();
                    formatter.Serialize(fs, works);
                }
                b = File.Exists(ServerName);
                return b;
            }
            catch
            {
                return false;
            }
        }


    }   
}
