/*
 * Pairs a user with an optional mobile device so both can sit in one list entry. GetIDPair builds
 * the key "deviceID@userNumber", or just the user number when there is no device. GetText, which
 * ToString also uses, builds the display label.
 */
using System;

namespace SELVOLIO.Central
{
    /// <summary>
    /// Paar aus RMUserShortInfo / RMRMODeviceInfo, z.B. um die jeweiligen Objekte einem ListControl hinzufügen zu können
    /// </summary>
    public class RMUserRMODevicePair
    {
        public RMUserRMODevicePair()
            : this(null, null)
        {
            
        }


        RMUserShortInfo _user = null;
        RMRMODeviceInfo _device = null;


        public RMUserRMODevicePair(RMUserShortInfo user, RMRMODeviceInfo device)
        {
            _user = user;            
            _device = device;
        }


        public RMUserShortInfo User
        {
            get { return _user; }
            set { _user = value; }
        }


        public RMRMODeviceInfo Device
        {
            get { return _device; }
            set { _device = value; }
        }


        /// <summary>
        /// String-Repräsentation aus DeviceID@RMUserNumber bzw. (ohne Device) RMUserNumber
        /// </summary>
        public string GetIDPair()
        {
            string res = "";

            // Without a user, GetIDPair and GetText both return "", even when a device is set.
            if (_user != null)
            {
                if (_device != null)
                {
                    // Example: device ID "X1" and user 12 give "X1@12"; without a device the
                    // result is "12".
                    res = string.Format("{0}@{1}", _device.ID, _user.Number);
                }
                else
                {
                    //Ohne Device
                    res = string.Format("{0}", _user.Number);
                }
            }
            return res;
        }



        /// <summary>
        /// Liefert einen Standardausgabestring z.B. für ein ListControl
        /// </summary>
        public string GetText()
        {
            string res = "";

            if (_user != null)
            {
                if (_device != null)
                {
                    // A device not enabled by the administrator is marked in the label, e.g. "Name
                    // (NICHT FREIGESCHALTET: Tablet)"; an enabled one shows as "Name (Tablet)".
                    res = _user.Name + " (" + ((!_device.AdminEnabled) ? "NICHT FREIGESCHALTET: " : "" ) + _device.Name + ")";
                }
                else
                {
                    res = _user.Name;
                }
            }
            return res;            
        }

        public override string ToString()
        {
 	         return GetText();
        }
    }
}
