/*
 * Checks the save form's mailbox-user list and its folder renaming rule against a runtime on a
 * copy of start/data. The static constructor saves four registry values, points them at the copy,
 * and reads the settings. In finally it writes the old values back, using an empty string where
 * none existed.
 */
using System;
using System.IO;
using System.Linq;
using galvolin.common.ramain;
using Selvolio.EAkte.Shared.Views.Model;
using Xunit;

namespace Tests.Cs
{
    /// <summary>038 Selvolio.EAkte.Shared.Views: the save form's logic that runs without WPF, on a copy of start/data.</summary>
    public class Part038Tests
    {
        /// <summary>The runtime on a copy of start/data, set up as the start does it; the registry values are restored once read.</summary>
        static Part038Tests()
        {
            var source = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "start", "data", "ra");
            var ra = Path.Combine(Path.GetTempPath(), "part038-" + Guid.NewGuid().ToString("N"));
            foreach (var f in Directory.GetFiles(source, "*", SearchOption.AllDirectories))
            {
                var dest = Path.Combine(ra, f.Substring(source.Length + 1));
                Directory.CreateDirectory(Path.GetDirectoryName(dest));
                File.Copy(f, dest);
            }
            var reg = new RAclsRegistry();
            // names and values are paired by index.
            var names = new[] { "DatPath", "ExePath", "NetRAPath", "BenutzerNummer" };
            var values = new[] { Path.Combine(ra, "dat"), Path.Combine(ra, "exe"), Path.Combine(ra, "dat"), "1" };
            var old = new string[names.Length];
            for (int i = 0; i < names.Length; i++)
            {
                reg.QueryUserInformationString("Global", names[i], ref old[i]);
                reg.WriteUserInformationString("Global", names[i], values[i]);
            }
            try
            {
                RARuntime.Instance.RARefresh();
                RARuntime.Instance.RAReadPlatz_Benutzerini();
            }
            finally
            {
                // Keys that had no value are written back as empty strings.
                for (int i = 0; i < names.Length; i++) reg.WriteUserInformationString("Global", names[i], old[i] ?? "");
            }
        }

        [Fact]
        public void Postkorb_FixedEntriesFirst_ThenUsersAsNumberTabName()
        {
            var list = clsPostkorbBenutzer.GetPostkorbBenutzer();
            // The fixed entries -4711, 0 and -2 come first, then the users from the copied data in
            // number order.
            Assert.Equal(new[] { "-4711", "0", "-2", "1", "2" }, list.Select(b => b.ID).ToArray());
            // A user's Text is its number padded to three digits, a tab, then the name; Name holds
            // only the name.
            Assert.Equal("001\tAnna Muster", list[3].Text);
            Assert.Equal("Anna Muster", list[3].Name);
        }

        [Fact]
        public void Postkorb_WithoutCaseHandler_LeavesItOut()
        {
            // With false, the case-handler entry is left out, and the second argument appears as
            // the first entry's text.
            var list = clsPostkorbBenutzer.GetPostkorbBenutzer(false, " ");
            Assert.DoesNotContain(list, b => b.ID == clsPostkorbBenutzer.EPF_EKORB_AKTENSB);
            Assert.Equal(" ", list[0].Text);
        }

        [Fact]
        public void Folder_RenameToSiblingName_IsRefused()
        {
            var root = new Folder("12/26", "0", null);
            var a = new Folder("Schriftsätze", "1", null, root);
            var b = new Folder("Rechnungen", "2", null, root);
            root.Children.Add(a);
            root.Children.Add(b);
            // Assigning a name that a sibling already has is refused, and the old name stays.
            b.Name = "Schriftsätze";
            Assert.Equal("Rechnungen", b.Name);
        }
    }
}
