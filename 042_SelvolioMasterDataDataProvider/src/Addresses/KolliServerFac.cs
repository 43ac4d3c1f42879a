using System;
using System.Dynamic;

namespace Selvolio.MasterData.DataProvider.Addresses
{
    /// <summary>
    /// Wird nur in wenigen Sonderfällen benutzt, um Infos des Adressen-/Aktenserver COM Variante zu übermitteln <br />
    /// KolliServer ruft die Änderung von Adressen-/Akten-Informationen auf der COM Schnittstelle manuell auf.
    /// </summary>
    internal class KolliServerFac
    {
        /// <summary>
        /// The first use picks the implementation; a later change to RAbKolliServerAktiv does not
        /// replace the instance that was created.
        /// </summary>
        private static Lazy<IKolliServer> _instance = new Lazy<IKolliServer>(CreateKolliServer);

        public static IKolliServer Instance
        {
            get
            {
                return _instance.Value;
            }
        }

        private static IKolliServer CreateKolliServer()
        {
            if (galvolin.common.ramain.RARuntime.Instance.RAbKolliServerAktiv)
            {
                return new KolliServerVb();
            }
            else
            {
                return new NullKolliServer();
            }
        }
    }
}
