/*
 * Contract for reporting a changed address or case file to a collision check, returning a success
 * flag.
 */
namespace Selvolio.MasterData.DataProvider.Addresses
{
    internal interface IKolliServer
    {
        bool NotifyAddressHasChanged(int adressId);

        bool NotifyCaseFileHasChanged(string caseFileNr);
    }
}
