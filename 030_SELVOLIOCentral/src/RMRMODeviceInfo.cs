using System;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Kurzinformationen über einen RMO-Device
    /// </summary>
    [Serializable()]
    public class RMRMODeviceInfo
    {
        /// <summary>
        /// Both constants hold the same ID string, and either name can be used.
        /// </summary>
        public static readonly string EDESK_DEVICE_ID = "E-DESK-DEVICE-ID";
        public static readonly string DEVICE_ID_EDESK = "E-DESK-DEVICE-ID";
        public static readonly string DEVICE_ID_OMA = "OMA-APP-DEVICE-ID";


        /// <summary>
        /// Eindeutige ID des Geräts (z.B. E-DESK-DEVICE-ID)
        /// </summary>
        public string ID { get; set; }


        /// <summary>
        /// Name des Geräts
        /// </summary>
        public string Name { get; set; }


        /// <summary>
        /// Wert auf True bedeutet, dass die Freigabe des Geräts vom Systemverwalter zugewiesen wurde
        /// </summary>
        public bool AdminEnabled { get; set; }
        


        public RMRMODeviceInfo()
        {            
        }

        /// <summary>
        /// Stores the values as given; null is not replaced with "".
        /// </summary>
        public RMRMODeviceInfo(string id, string name, bool adminEnabled)
        {
            this.ID = id;
            this.Name = name;
            this.AdminEnabled = adminEnabled;
        }

    }
}
