/*
 * Checks the master-data services against a copy of the start data. It covers recent case files
 * kept in a user's Akte.ini, case file lookup, dunning-level colours switched by parameter 137,
 * and address search in the pool's ADR files. It also covers the argument handling of the relation
 * removers and of the temporary address deleter. The field initializer starts the runtime on a
 * fresh copy for each test instance, and each test writes the files it needs into that copy's
 * paths.
 */
using System;
using System.IO;
using System.Text;
using System.Windows.Media;
using galvolin.common.ramain;
using Selvolio.MasterData.DataProvider.Addresses;
using Selvolio.MasterData.DataProvider.Model;
using Selvolio.MasterData.DataProvider.Service;
using Xunit;

namespace Tests.Cs
{
    public class Part042Tests
    {
        /// <summary>
        /// Path of this test's copy; the colour test writes parameter 137 below it.
        /// </summary>
        private readonly string _dat = Part039Tests.StartRuntimeOnCopyOfStartData();

        [Fact]
        public void KeepsRecentCaseFilesThatExistAndAddsSavedOnes()
        {
            var ini = Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "Benutzer", "1", "Akte.ini");
            // Two recent entries, of which only 1/50 exists in the data.
            File.WriteAllText(ini, "[AktenMRU]\r\nItemCount=2\r\nKey1=1/50\r\nText1=1/50 Anna\r\nKey2=99/50\r\nText2=99/50 niemand\r\n");
            var service = new CaseFileS { IncludeUserCaseFiles = true };

            // The missing 99/50 is dropped on loading.
            Assert.Equal(new[] { "1/50 Anna" }, service.LoadAllRecentRaw());

            service.SaveRecent(new CaseFileM { Number = "2/50", ShortDescription = "Bernd" });
            // Saving writes a list of two entries, one of them the new 2/50.
            Assert.Contains("ItemCount=2", File.ReadAllText(ini));
            Assert.Contains("2/50 Bernd", service.LoadAllRecentRaw());
        }

        [Fact]
        public void AnswersUserCaseFilesOnlyForExistingUsersWhenIncluded()
        {
            Assert.Equal("1/50", new CaseFileS { IncludeUserCaseFiles = true }.LoadCaseFileModel("1/50").Number);
            // An unknown number, or a call without IncludeUserCaseFiles, gives an empty number
            // rather than null.
            Assert.Equal(string.Empty, new CaseFileS { IncludeUserCaseFiles = true }.LoadCaseFileModel("99/50").Number);
            Assert.Equal(string.Empty, new CaseFileS().LoadCaseFileModel("1/50").Number);
        }

        [Fact]
        public void ColoursTheDunningLevelOnlyWhenParameter137HoldsG()
        {
            // Without parameter 137, a level gets this pale yellow.
            Assert.Equal(Color.FromArgb(255, 255, 255, 208), new CaseFileS().CaseFileBrush(3).Color);

            Part039Tests.WriteParameter(Path.Combine(_dat, "datum"), 137, "G");
            var reg = new RAclsRegistry();
            string old = null;
            // Keeps the registry's data path so it can be put back once the runtime has read the
            // copy's.
            reg.QueryUserInformationString("Global", "DatPath", ref old);
            reg.WriteUserInformationString("Global", "DatPath", _dat);
            // The runtime reads its paths again only after RARefresh, and then reads the user ini.
            RARuntime.Instance.RARefresh();
            RARuntime.Instance.RAReadPlatz_Benutzerini();
            // Restored before the assertions; an unset value is written back as empty.
            reg.WriteUserInformationString("Global", "DatPath", old ?? "");
            var service = new CaseFileS();
            Assert.Equal(Colors.Gold, service.CaseFileBrush(1).Color);
            Assert.Equal(Colors.Orange, service.CaseFileBrush(2).Color);
            Assert.Equal(Colors.Red, service.CaseFileBrush(4).Color);
        }

        [Fact]
        public void FindsAnAddressByNumberInThePoolsAdrFiles()
        {
            // ADR under the pool holds the address files; a GOADR folder is created in the data
            // path as well.
            var adr = Directory.CreateDirectory(Path.Combine(RARuntime.Instance.RAPlatz.sPoolPath, "ADR")).FullName;
            Directory.CreateDirectory(Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "GOADR"));
            // Number 123 with an asterisk, the <AN> marker, then first name and surname. The part
            // from # onward does not appear in the full name.
            File.WriteAllText(Path.Combine(adr, "23a"), "123*\r\n<AN>\r\nMax\r\nMuster#1\r\nHauptstr. 1\r\nBerlin\r\n", Encoding.Default);
            var service = new AddressS();

            Assert.True(service.Load(123));
            Assert.Equal("Max Muster", service.Addresses[0].FullName);
            Assert.Equal("Berlin", service.Addresses[0].City);
            // No record has number 124.
            Assert.False(service.Load(124));
        }

        [Fact]
        public void RelationRemoversRejectNoParametersAndCountNothingWithoutAddresses()
        {
            Assert.Throws<ArgumentNullException>(() => new AddressRelationsFromCaseFileRemover().RemoveAddressRelations(null));
            Assert.Throws<ArgumentNullException>(() => new AddressRelationsFromAddressesRemover().RemoveAddressRelations(null));
            // Empty parameters change no dataset.
            Assert.Equal(0, new AddressRelationsFromCaseFileRemover().RemoveAddressRelations(new RemoveAddressRelationsParams()).ChangedDatasetsCount);
            Assert.Equal(0, new AddressRelationsFromAddressesRemover().RemoveAddressRelations(new RemoveAddressRelationsParams()).ChangedDatasetsCount);
        }

        [Fact]
        public void TemporaryAddressesNeedTheDeletionProgram()
        {
            // ThrowsAny also accepts any subtype of IOException.
            Assert.ThrowsAny<IOException>(() => new TemporaryAddressesDeleter().Delete(new[] { 880000001 }));
        }
    }
}
