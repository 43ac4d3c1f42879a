using System;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows;
using galvolin.common.ramain;

namespace Selvolio.Central.EVersand
{
    /// <summary>
    /// Start of Selvolio.Central.EVersand.exe. The callers hand over what to send in one of three ways:
    /// a KTV hand-over file (-ParameterFile with [SpeichernParameter2017] sections, from the word processor),
    /// a parameter file of key=value lines (-ParameterFile, 012 EVersandManager), or the arguments
    /// -AktenNr=... -Files="a|b" -KeepFiles=... (004 clsSendToEVersand).
    /// </summary>
    public static class Program
    {
        [STAThread]
        public static int Main(string[] args)
        {
            RARuntime.Instance.RAReadPlatz_Benutzerini();
            string parameterFile = Helper.GetArgumentValue<string>("-ParameterFile", args, "=");
            if (!string.IsNullOrEmpty(parameterFile) && File.ReadAllText(parameterFile, Encoding.Default).Contains("[SpeichernParameter2017]"))
            {
                KTV ktv = new KTV(parameterFile);
                if (ktv.ShowVersandDialog())
                    ktv.SendFiles();
                ktv.WriteOutputFile();
                return 0;
            }

            string[] values = string.IsNullOrEmpty(parameterFile)
                ? args.Select(x => x.Trim().TrimStart('-')).ToArray()
                : File.ReadAllLines(parameterFile, Encoding.Default);
            VersandWindow window = new VersandWindow(ReadStartParams(values));
            new Application().Run(window);
            return 0;
        }

        /// <summary>
        /// The dispatch from key=value pairs. The files (Files or MainFiles, separated by "|") are the pleading first and
        /// its attachments after it; KeepFiles=True keeps them after sending.
        /// </summary>
        public static StartParams ReadStartParams(string[] values)
        {
            StartParams p = new StartParams
            {
                AktenNr = Helper.GetArgumentValue<string>("AktenNr", values, "="),
                AdressNr = Helper.GetArgumentValue<int>("AdressNr", values, "="),
                Gerichtskennzeichen = Helper.GetArgumentValue<string>("Gerichtskennzeichen", values, "="),
                Title = Helper.GetArgumentValue<string>("Title", values, "="),
                Subject = Helper.GetArgumentValue<string>("Subject", values, "="),
                BodyText = Helper.GetArgumentValue<string>("BodyText", values, "="),
                BodyFile = Helper.GetArgumentValue<string>("BodyFile", values, "="),
                Priority = Helper.GetArgumentValue<string>("Priority", values, "="),
                LockRecipient = Helper.GetArgumentValue<bool>("LockRecipient", values, "="),
                DeleteFiles = !Helper.GetArgumentValue<bool>("KeepFiles", values, "=")
            };
            string files = Helper.GetArgumentValue<string>("Files", values, "=") ?? Helper.GetArgumentValue<string>("MainFiles", values, "=");
            foreach (string file in (files ?? string.Empty).Split(new[] { '|' }, StringSplitOptions.RemoveEmptyEntries))
            {
                p.DocumentList.Add(new Anlage(file, Path.GetFileName(file), Path.GetFileNameWithoutExtension(file),
                    p.DocumentList.Count == 0 ? Anlage.AnlagenTyp.Schriftsatz : Anlage.AnlagenTyp.Anlage));
            }
            string ansprechpartner = Helper.GetArgumentValue<string>("AnspList", values, "=");
            foreach (string nummer in (ansprechpartner ?? string.Empty).Split(new[] { ',', ';' }, StringSplitOptions.RemoveEmptyEntries))
                p.AnspList.Add(int.Parse(nummer));
            return p;
        }
    }
}
