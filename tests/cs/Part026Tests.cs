using System;
using System.IO;
using System.Linq;
using System.Text;
using talrevik.common.dropbox;
using Xunit;

namespace Tests.Cs
{
    /// <summary>026 talrevik.common.dropbox with %APPDATA% on a temp folder; the account calls go to the DropNet stand-in, which refuses the sign-in.</summary>
    public class Part026Tests
    {
        /// <summary>Runs body with %APPDATA% (under Mono XDG_CONFIG_HOME) on a new temp folder.</summary>
        private static void WithAppData(Action<string> body)
        {
            string old = Environment.GetEnvironmentVariable("XDG_CONFIG_HOME");
            string dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "part026-" + Guid.NewGuid().ToString("N"))).FullName;
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", dir);
            try
            {
                Assert.Equal(dir, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData));
                body(dir);
            }
            finally
            {
                Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", old);
            }
        }

        [Fact]
        public void FindsTheDropboxRootInHostDbElseInInfoJsonPersonalBeforeBusiness()
        {
            WithAppData(app =>
            {
                Assert.Equal("", DropBox.GetDropBoxDataPath());
                string info = Path.Combine(Directory.CreateDirectory(Path.Combine(app, "Dropbox")).FullName, "info.json");
                File.WriteAllText(info, "{\"business\":{\"path\":\"/data/Dropbox (Kanzlei)\"}}");
                Assert.Equal("/data/Dropbox (Kanzlei)", DropBox.GetDropBoxDataPath());
                File.WriteAllText(info, "{\"personal\":{\"path\":\"/data/Dropbox\"},\"business\":{\"path\":\"/data/Dropbox (Kanzlei)\"}}");
                Assert.Equal("/data/Dropbox", DropBox.GetDropBoxDataPath());
                string host = Path.Combine(Directory.CreateDirectory(Path.Combine(app, "Dropbox")).FullName, "host.db");
                File.WriteAllText(host, "5f3c\n" + Convert.ToBase64String(Encoding.UTF8.GetBytes("/data/Büro")));
                Assert.Equal("/data/Büro", DropBox.GetDropBoxDataPath());
                File.WriteAllText(host, "one line only");
                Assert.Equal("/data/Dropbox", DropBox.GetDropBoxDataPath());
            });
        }

        /// <summary>One flow: the token file is read on the first call only, and the account state is shared by all calls.</summary>
        [Fact]
        public void StoredTokenCountsAsRegisteredUntilTheAccountRefusesAndUnregisterEmptiesTheFile()
        {
            WithAppData(app =>
            {
                string db = Path.Combine(Directory.CreateDirectory(Path.Combine(app, "selvolio", "config")).FullName, "db");
                // token '\0' secret, stored backwards with each character as 255 minus its code
                File.WriteAllBytes(db, ("tok" + '\0' + "sec").Reverse().Select(c => (byte)(255 - c)).ToArray());
                Assert.True(DropBox.IsAppRegistered());

                QuotaInfo quota = DropBox.GetQuotaInfo();
                Assert.Equal(new long[] { 0, 0, 0 }, new[] { quota.quota, quota.normal, quota.shared });
                Assert.False(DropBox.IsAppRegistered());
                Assert.Null(DropBox.GetClient());

                // No Dropbox process here: the file counts as changed, and as not synced.
                Assert.True(DropBox.IsChanged("Akten"));
                Assert.False(DropBox.WaitForDropboxSynced("Akten"));
                Assert.True(DropBox.IsChangedRemote("Akten"));

                DropBox.UnregisterApp();
                Assert.Equal(new byte[] { 255 }, File.ReadAllBytes(db));
                Assert.False(DropBox.IsAppRegistered());
            });
        }
    }
}
