/*
 * Notifier that does nothing: both calls skip all work and report success by returning true.
 */
namespace Selvolio.MasterData.DataProvider.Addresses
{
    internal class NullKolliServer : IKolliServer
    {
        public bool NotifyAddressHasChanged(int adressId)
        {
            return true;
        }

        public bool NotifyCaseFileHasChanged(string caseFileNr)
        {
            return true;
        }
    }
}
