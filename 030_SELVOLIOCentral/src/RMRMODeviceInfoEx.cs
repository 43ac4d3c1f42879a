using System;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Erweiterte Kurzinformationen über einen RMO-Device
    /// </summary>
    [Serializable()]
    public class RMRMODeviceInfoEx : RMRMODeviceInfo
    {
        /// <summary>
        /// -1 means the free memory is unknown or was never set.
        /// </summary>
        long _freeMemBytes = -1;

        public RMRMODeviceInfoEx()
        {
        }


        public RMRMODeviceInfoEx(string id, string name, bool adminEnabled)
            : base(id, name, adminEnabled)
        {
        }

        /// <summary>
        /// Copies only the base fields, so FreeMemBytes stays -1. A null info throws.
        /// </summary>
        public RMRMODeviceInfoEx(RMRMODeviceInfo info)
            :base(info.ID, info.Name, info.AdminEnabled)
        {
        }



        /// <summary>
        /// Freier Speicher des Geräts in Bytes
        /// </summary>
        public long FreeMemBytes
        {
            get { return _freeMemBytes; }
            set { _freeMemBytes = value; }
        }        
    }
}
