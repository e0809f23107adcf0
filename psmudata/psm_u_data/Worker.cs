using System;

namespace psm_u_data
{
    /// <summary>
    /// Пользователь который взял лицензию или пытается
    /// </summary>
    [Serializable]
    public class Worker
    {
        public string id;
        public DateTime LastUse;
        public string UserName;

        /// <summary>
        /// The id is the same string as the user name, so two workers with the same name count as
        /// one seat.
        /// </summary>
        public Worker(string _UserName)
        {
            UserName = _UserName;
            LastUse = DateTime.Now;
            id = _UserName;
        }

        /// <summary>
        /// Потраченное время с последнего использования 
        /// для данного работника в секундах
        /// </summary>
        /// <returns></returns>
        public long LenTime()
        {
            // Uses local time on both sides, so a clock or daylight-saving change shifts the
            // result.
            TimeSpan ts = DateTime.Now - LastUse;
            // Total whole seconds with the fractional part dropped. For example, 1 day 2 hours 3
            // minutes 4 seconds gives 86400+7200+180+4 = 93784.
            long sec = ts.Days * 86400L + ts.Hours * 3600 + ts.Minutes * 60 + ts.Seconds;
            // LastUse more than a second in the future counts as very old, so RemoveByTime treats
            // that worker as idle.
            if (sec < -1) return long.MaxValue-1;            
            return sec;
        }
    }
}
