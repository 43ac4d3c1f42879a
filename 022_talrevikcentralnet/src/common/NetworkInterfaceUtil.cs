namespace talrevik.central.net.common
{
    using System.Linq;
    using System.Net.NetworkInformation;

    public class NetworkInterfaceUtil
    {
        /// <summary>
        /// Gibt die MAc-Adresse des Computers zurück
        /// </summary>
        public static PhysicalAddress GetMacAddress()
        {
            // Gibt die MAC-Adresse der ersten betriebsbereiten Ethernet- oder WLAN-Netzwerkkarte zurück

            var macAddr =(
               from nic in NetworkInterface.GetAllNetworkInterfaces()
               where (nic.NetworkInterfaceType == NetworkInterfaceType.Ethernet || nic.NetworkInterfaceType == NetworkInterfaceType.Wireless80211) && nic.OperationalStatus == OperationalStatus.Up
               select nic.GetPhysicalAddress()
            ).FirstOrDefault();

            // Null when no Ethernet or Wi-Fi adapter is up. If several qualify, the first in
            // enumeration order wins.
            return macAddr;

        }
    }
}
