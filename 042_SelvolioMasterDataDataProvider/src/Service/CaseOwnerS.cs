/*
 * On construction it adds one CaseOwnerM for each entry of a new colSachbearbeiter, in enumeration
 * order, copying AktenSachbearbeiter into Token and Beschreibung into Description.
 */
namespace Selvolio.MasterData.DataProvider.Service
{
    using Selvolio.MasterData.DataProvider.Model;
    using galvolin.stm.Sachbearbeiter;
    using System.Collections.ObjectModel;

    public class CaseOwnerS : ObservableCollection<CaseOwnerM>
    {
        public CaseOwnerS()
        {
            colSachbearbeiter users = new colSachbearbeiter();
            foreach(clsSachbearbeiter item in users)
            {
                this.Add(new CaseOwnerM()
                {
                    Token = item.AktenSachbearbeiter,
                    Description = item.Beschreibung
                });
            }


        }
    }
}
