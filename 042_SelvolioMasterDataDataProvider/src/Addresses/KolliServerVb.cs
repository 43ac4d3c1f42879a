/*
 * Forwards change notifications to a COM object created from a ProgID. The object is created only
 * on the first call made while RAbKolliServerAktiv is set; otherwise the calls return true without
 * creating it.
 */
using galvolin.common.ramain;
using System;

namespace Selvolio.MasterData.DataProvider.Addresses
{
    internal class KolliServerVb : IKolliServer
    {
        private const string KOLLI_PROG_ID = "KolliPrüfung.clsKollisionsInfo";

        /// <summary>
        /// The Lazy delays COM creation until it is needed. Because it is built with a value
        /// factory, a creation exception is cached and rethrown on later accesses.
        /// </summary>
        private Lazy<dynamic> _kolliInstance = new Lazy<dynamic>(CreateKolliInstance);

        public KolliServerVb()
        {
        }

        #region IKolliServer

        public bool NotifyAddressHasChanged(int adressId)
        {
            if (RARuntime.Instance.RAbKolliServerAktiv)
            {
                dynamic kolliInstance = _kolliInstance.Value;
                // The call is late-bound through dynamic, and the return value of the COM method
                // is converted to bool.
                return kolliInstance.AdreßÄnderungEintragen(adressId);
            }
            return true;
        }

        public bool NotifyCaseFileHasChanged(string caseFileNr)
        {
            if (RARuntime.Instance.RAbKolliServerAktiv)
            {
                dynamic kolliInstance = _kolliInstance.Value;
                return kolliInstance.AkteEintragenÄndern(caseFileNr);
            }
            return true;
        }

        #endregion

        #region private

        private static object CreateKolliInstance()
        {
            return CreateInstanceOf(KOLLI_PROG_ID);
        }

        private static object CreateInstanceOf(string progId)
        {
            // Passing true makes an unregistered ProgID raise an exception instead of returning
            // null.
            var t = Type.GetTypeFromProgID(progId, true);
            return Activator.CreateInstance(t);
        }

        #endregion
    }
}
