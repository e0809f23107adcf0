/*
 * Gives static access to the license-server settings, the file paths, and the current organisation
 * id and name. Each id or name request re-reads the user license file through function. Settings
 * are loaded with BinaryFormatter and LmTypeBinder, which only accepts the settings and worker
 * types. LmSettings holds the server path and the idle time, and its LCount builds a new Lcm on
 * every read.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;

namespace psm_u_data
{
    public static class lmGlobalData
    {
        /// <summary>
        /// Настройки синхронизации
        /// </summary>
        public static LmSettings sett;

        public static string LM_FILE_USER_LIC()
        {
            return AppPath() + "\\psm_ui.dll";
        }

        /// <summary>
        /// номер текущего пользователя
        /// </summary>
        public static uint GET_ID_ORG()
        {
            function.GET_CURRENT_USER(LM_FILE_USER_LIC());
            int id = function.LOAD_USER_ID();
            return (uint)id;
        }

        /// <summary>
        /// имя текущего пользователя
        /// </summary>
        public static string GET_NAME_ORG()
        {
            // Throws a NullReferenceException if no user has ever been loaded.
            function.GET_CURRENT_USER(LM_FILE_USER_LIC());
            return function.CurrentUser.name;
        }

        /// <summary>
        /// Путь приложения
        /// </summary>
        public static string AppPath()
        {            
            // Unlike _sys_GetAppPathWork, this path is neither uppercased nor trimmed.
            return Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location);
        }

         
        /// <summary>
        /// Имя файла настроек
        /// </summary>
        /// <returns></returns>
        public static string lmSettFileName(string PathSrv)
        { return PathSrv + "\\Settings.pstt"; }

        public static string LicFileName(string PathSrv)
        {
            return PathSrv + "\\psm_lmt.pstt";
        }

        /// <summary>
        ///  Загрузка настроек лицензии
        /// </summary>
        /// <param name="err">Возвращаемый параметр ошибки</param>
        /// <returns>если конфиг мена возвращает false</returns>
        public static bool loadSettings(ref string err, string PathSrv)
        {
            string FileName = lmGlobalData.lmSettFileName(PathSrv);
            try
            {
                using (FileStream fs = new FileStream(FileName, FileMode.OpenOrCreate))
                {
                    var formatter = new BinaryFormatter();
                    formatter.Binder = new LmTypeBinder();
                    sett = (LmSettings)(formatter.Deserialize(fs));
                }
            }
            catch(Exception ex)
            {
                err = ex.Message;
                sett = new LmSettings(AppPath(), 1);
            }
            bool res = File.Exists(FileName) && sett != null;
            return res;
        }
    }

    /// <summary>
    /// Допустимые типы при чтении файлов настроек и списка работников
    /// </summary>
    internal sealed class LmTypeBinder : SerializationBinder
    {
        /// <summary>
        /// Matched by full type name only; the assembly name is ignored.
        /// </summary>
        private static readonly Type[] Allowed = { typeof(LmSettings), typeof(Worker), typeof(Worker[]), typeof(List<Worker>) };

        /// <summary>
        /// Any other type throws and aborts deserialisation, which the callers' catch blocks
        /// handle.
        /// </summary>
        public override Type BindToType(string assemblyName, string typeName)
        {
            foreach (Type t in Allowed)
                if (t.FullName == typeName)
                    return t;
            throw new SerializationException("Недопустимый тип: " + typeName);
        }
    }
    
    /// <summary>
    /// Настройки серверной части
    /// </summary>
    [Serializable]
    public class LmSettings
    {
        /// <summary>
        /// значение для возвращения
        /// </summary>
        const string ErrCountLic = "(нет значения)";

        private string _PathSerever;
        
        /// <summary>
        /// Stored in seconds; the TimeWork property converts to and from minutes.
        /// </summary>
        private int _TimeWork;

        /// <summary>
        /// Goes through the setters, so a default outside 1 to 120 leaves _TimeWork at 0.
        /// </summary>
        public LmSettings(string defPath, int defTimeMinutes )
        {
            TimeWork = defTimeMinutes;
            PathServer = defPath;
        }

        /// <summary>
        /// Сохранение настроек сервера по выбранному путю
        /// </summary>
        /// <returns></returns>
        public bool save( string PathSrv)
        {
            string FileName = lmGlobalData.lmSettFileName(PathSrv);
            try
            {
                using (FileStream fs = new FileStream(FileName, FileMode.OpenOrCreate))
                {
                    var formatter = new BinaryFormatter();
                    formatter.Serialize(fs, this);
                }
                bool resutl = System.IO.File.Exists(FileName);
                return resutl;
            }
            catch { return false; }
        }
      
        /// <summary>
        /// Builds a new Lcm on each call, which can load settings and re-read the license file. A
        /// count of 0 or less gives the placeholder text.
        /// </summary>
        public string GetLicCount(string PathSrv)
        {
            Lcm lml = new Lcm(PathSrv);
            int cc = lml.LicCount(PathSrv);
            if (cc <= 0)
                return ErrCountLic;
            return cc.ToString();
        }

       [DisplayName("1.Путь к серверу")]
       [Description("Путь размещения файлов сервера лицензий")]
        public string PathServer { get { return _PathSerever; } set { _PathSerever = value; } }

        /// <summary>
        /// Время в минутах указанное в диапазоне
        /// </summary>
        [Description("Время простоя в работе лицензии по истечении которого лицензия высвобождается (Задается в диапазоне от 1 до 120 минут)")]
        [DisplayName("2.Время простоя")]
        public int TimeWork
        {
            // Setting 30 stores 1800 and reads back as 30. An out-of-range value such as 0 is
            // ignored without error.
            get { return _TimeWork / 60; }
            set { if (value >= 1 && value <= 120) _TimeWork = value * 60; }
        }

        [Description("Максимально допустимое число одновременно работающих лицензий")]
        [DisplayName("3.Лицений")]
        public string LCount
        { get { 
            // Recomputed on every read, so each display of the property re-reads the files.
            return GetLicCount(PathServer);
        } }
        
        /// <summary>
        /// Each read re-reads the user license file.
        /// </summary>
        [Description("Имя обладателя лицензии (пользователя)")]
        [DisplayName("4.Пользователь")]
        public string UserOrgNamne { get { return lmGlobalData.GET_NAME_ORG(); } }
        
        [DisplayName("5.Номер")]
        [Description("Номер обладателя лицензии (пользователя)")]
        public uint IDOrgName { get { return lmGlobalData.GET_ID_ORG(); } }
    }
}
