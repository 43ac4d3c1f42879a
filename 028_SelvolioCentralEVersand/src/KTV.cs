/*
 * Runs one electronic dispatch job described by an INI-style parameter file. The constructor reads
 * that file into print and save parameter objects, an attachment list and a few cached fields such
 * as case number and subject. ShowVersandDialog lets the user edit these in a dispatch dialog and,
 * on confirm, refreshes the cached fields. SendFiles then sends the attachments to every selected
 * addressee over each channel flagged on that addressee. WriteOutputFile writes the parameters
 * back to a sibling "_output" file. Reading and writing both go through ReadWriteDataKTV, which
 * picks the direction by a flag and converts each value with small InOut helpers.
 */
using System;
using System.Collections.Generic;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using TXTextControl;
using Selvolio.beA.Export;
using Selvolio.Central.Ui.Dialogs;
using Selvolio.Office.Controls;
using galvolin.bu.dms;
using galvolin.common.contracts;
using galvolin.common.ramain;
using galvolin.common.xptrace;
using galvolin.stm;
using galvolin.tvp;
using galvolin.tvp.printword;
using galvolin.tvp.saveword;

namespace Selvolio.Central.EVersand
{
  public class KTV
  {

    /// <summary>
    /// Print-side state: addressees, the attachment items in oAnlagen, cover-letter data and the
    /// beA sender and recipient list. It is replaced by the dialog's copy when the user confirms.
    /// </summary>
    private Druckparameter2017 druckParameter2017;

    /// <summary>
    /// Save-side state read from the parameter file and written to the output file. Its
    /// sAktennummer is copied into druckParameter2017.sAktennummer after reading and after the
    /// dialog.
    /// </summary>
    private SpeichernParameter2017 speicherParameter2017;
    /// <summary>
    /// Passed by ref into Zusatzschreiben and WerteVW_DDSpeichern. Monitor calls run only while
    /// RADebugFlag() is true.
    /// </summary>
    private XPTrace xpTrace = new XPTrace("Drucker", XPtraceAssemblyDebug.EVersand);

    /// <summary>
    /// Every printer installed on this machine, keyed by name. It is filled once in ParseParamFile
    /// and only handed to the dialog.
    /// </summary>
    private Dictionary<string, PrinterInfo> printerList;

    /// <summary>
    /// Print-file number mapped to file extension, seeded in ParseParamFile from sDDNr and
    /// sReservierteDDNr.
    /// </summary>
    private Dictionary<string, string> druckDateiList;

    /// <summary>
    /// Created empty in ParseParamFile and only passed to the dialog.
    /// </summary>
    private List<int> ansprechpartnerList;

    /// <summary>
    /// Anlage objects rebuilt from oAnlagen at the start of each SendFiles run. The entry at index
    /// 0 is typed Schriftsatz.
    /// </summary>
    private List<Anlage> attachmentList;

    /// <summary>
    /// Case number as last loaded. After the dialog it is compared with the confirmed one to detect
    /// a case change.
    /// </summary>
    private string aktennummer;

    private string aktenbezeichnung;

    /// <summary>
    /// Taken from iAdressNummerGgfVertreter and passed to the dialog. It is set to 0 once the
    /// dialog is confirmed.
    /// </summary>
    private int adressnummer;

    /// <summary>
    /// Subject used by every channel, taken from sBemerkung.
    /// </summary>
    private string betreff;

    private string gerichtskennzeichen;

    private string sachbearbeiter;

    /// <summary>
    /// Set in ParseParamFile to the parameter file's name with "_output" before the extension.
    /// </summary>
    private string outFileName;


    /// <summary>
    /// Throws FileNotFoundException when the file is missing. ParseParamFile catches and traces its
    /// own failures, so a file that exists but fails partway through parsing still yields an
    /// object; fields after the failing step keep their defaults.
    /// </summary>
    public KTV(string paramFileName)
    {
      if (File.Exists(paramFileName))
      {
        ParseParamFile(paramFileName);
      }
      else
      {
        throw new FileNotFoundException("Übergabedatei aus der KTV nicht gefunden", paramFileName);
      }
    }

    public bool ShowVersandDialog()
    {
      // The first attachment is held back while the dialog runs and put back at the front on
      // confirm. The dialog therefore sees only the later items, and the main document stays at
      // index 0, which SendFiles types as Schriftsatz. Example: [A,B,C] → dialog gets [B,C] → user
      // drops C → oAnlagen becomes [A,B].
      List<EGVPDocumentsItem> existingAttachments = new List<EGVPDocumentsItem>();

      if (druckParameter2017.oAnlagen.Count > 0)
      {
        existingAttachments.Add(druckParameter2017.oAnlagen[0]);
        druckParameter2017.oAnlagen.RemoveAt(0);
      }

      // The dialog receives the current parameter objects and lookup tables. Its own copies are
      // read back below only when it is confirmed.
      Selvolio.Office.Controls.EVersand versand = new Selvolio.Office.Controls.EVersand(IntPtr.Zero, druckParameter2017.sAktennummer, adressnummer, druckParameter2017, speicherParameter2017, printerList, druckDateiList, ansprechpartnerList, true);
      if (versand.ShowDialog().Value)
      {
        druckParameter2017 = versand.Druckparameter;
        speicherParameter2017 = versand.Saveparameter;

        // Keeps the print side's case number equal to the one the dialog saved.
        druckParameter2017.sAktennummer = speicherParameter2017.sAktennummer;

        // When the user switched to another case, the cover letter is rebuilt for it. Without
        // this, the court reference and short designation read below would still belong to the old
        // case.
        if (aktennummer != druckParameter2017.sAktennummer)
        {
          aktennummer = druckParameter2017.sAktennummer;
          druckParameter2017.oZusatzanschreiben = new Zusatzschreiben(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) + "Benutzer\\32WWDRCK.INI", aktennummer, ref xpTrace, null);
        }

        adressnummer = 0;

        // Forced to RTF after every confirmation, so this is the extension written to the output
        // file.
        speicherParameter2017.sDateiExtension = "RTF";

        // Refreshes the cached values from the confirmed parameters. SendFiles reads only these
        // fields, not the dialog.
        betreff = speicherParameter2017.sBemerkung;
        gerichtskennzeichen = druckParameter2017.oZusatzanschreiben.Gerichtsaktenzeichen;
        sachbearbeiter = speicherParameter2017.sSachbearbeiter;
        aktenbezeichnung = druckParameter2017.oZusatzanschreiben.Aktenobjekt.sAktenkurzbezeichnung;

        // Appends the dialog's attachment list after the held-back first item.
        foreach (EGVPDocumentsItem egvpDocumentsItem in druckParameter2017.oAnlagen)
        {
          existingAttachments.Add(egvpDocumentsItem);
        }

        druckParameter2017.oAnlagen = existingAttachments;

        return true;
      }
      else
      {
        return false;
      }
    }

    /// <summary>
    /// Builds an optional mail text from two RTF text blocks and rebuilds attachmentList. Then, for
    /// each selected addressee, it calls every channel whose flag is set, so one addressee can
    /// receive the same files several ways. An exception for one addressee is traced and the loop
    /// moves on. Declining an Adobe-encryption notice, however, returns from the whole method and
    /// skips all remaining addressees and channels.
    /// </summary>
    public void SendFiles()
    {
      Send send = new Send();
      // Stays empty unless the short-letter option is set. An empty text makes the E-Brief channel
      // use its dialog variant below.
      string mailText = string.Empty;
      if (druckParameter2017.bVersandMitKurzbrief)
      {
        try
        {
          // Used only to convert the RTF text blocks to plain text. It is disposed once both
          // blocks are read.
          TextControl textControl = new TextControl();
          textControl.CreateControl();

          // Six candidate paths are tried in order and the first existing file wins. The pool path
          // roots come before the dat path roots, and within each root the order is the
          // get_RADat(236) folder, then TEXT, then STANDARD.
          List<string> FilePathfinder = new List<string>();

          string filepath;
          if (!string.IsNullOrEmpty(druckParameter2017.oZusatzanschreiben.Kurzbrieftextbaustein))
          {
            string rtfFilename = druckParameter2017.oZusatzanschreiben.Kurzbrieftextbaustein;
            string path = string.Empty;
            if (rtfFilename != string.Empty)
            {
              FilePathfinder.Clear();
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\" + RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.get_RADat(236) + rtfFilename + ".rtf"));
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\TEXT\\" + rtfFilename + ".rtf");
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\STANDARD\\" + rtfFilename + ".rtf");
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\" + RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.get_RADat(236) + rtfFilename + ".rtf"));
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\TEXT\\" + rtfFilename + ".rtf");
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\STANDARD\\" + rtfFilename + ".rtf");
              foreach (string text2 in FilePathfinder)
              {
                if (File.Exists(text2))
                {
                  path = text2;
                  break;
                }
              }
              if (!string.IsNullOrEmpty(path))
              {
                // Loads the RTF into the text control and reads it back as plain text. The
                // short-letter text starts mailText with a leading newline.
                FileStream fileStream = new FileStream(path, FileMode.OpenOrCreate);
                textControl.Load(fileStream, StreamType.RichTextFormat);
                string text3 = string.Empty;
                textControl.Save(out text3, StringStreamType.PlainText);
                mailText = Environment.NewLine + text3;
                fileStream.Close();
              }
              else if (xpTrace.RADebugFlag())
              {
                xpTrace.Monitor("EVersandKTV", "Kurzbrief", "RTF-Datei in keinem Verzeichnis gefunden");
              }
            }
          }

          // The greeting block is searched the same way and appended after the short-letter text.
          // Example: short letter "Anbei" and greeting "MfG" give mailText = NewLine + "Anbei" +
          // NewLine + "MfG".
          if (!string.IsNullOrEmpty(druckParameter2017.oZusatzanschreiben.GrussformelMandant))
          {
            string rtfFilename = druckParameter2017.oZusatzanschreiben.GrussformelMandant;
            string path = string.Empty;
            if (rtfFilename != string.Empty)
            {
              FilePathfinder.Clear();
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\" + RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.get_RADat(236) + rtfFilename + ".rtf"));
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\TEXT\\" + rtfFilename + ".rtf");
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sPoolPath.ToUpper() + "\\STANDARD\\" + rtfFilename + ".rtf");
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\" + RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.get_RADat(236) + rtfFilename + ".rtf"));
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\TEXT\\" + rtfFilename + ".rtf");
              FilePathfinder.Add(RARuntime.Instance.RAPlatz.sDatPath.ToUpper() + "\\STANDARD\\" + rtfFilename + ".rtf");
              foreach (string text2 in FilePathfinder)
              {
                if (File.Exists(text2))
                {
                  path = text2;
                  break;
                }
              }
              if (!string.IsNullOrEmpty(path))
              {
                FileStream fileStream = new FileStream(path, FileMode.OpenOrCreate);
                textControl.Load(fileStream, StreamType.RichTextFormat);
                string text3 = string.Empty;
                textControl.Save(out text3, StringStreamType.PlainText);
                mailText = mailText + Environment.NewLine + text3;
                fileStream.Close();
              }
              else
              {
                if (xpTrace.RADebugFlag())
                {
                  xpTrace.Monitor("EVersand", "Grussformel", "RTF-Datei in keinem Verzeichnis gefunden");
                }
              }
            }
          }
          textControl.Dispose();
          // Per-user RAWORD.INI under the pool path's Benutzer\<user number> folder. It stores the
          // chosen text blocks in section E-Versand.
          filepath = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + "Benutzer\\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + "\\RAWORD.INI";
          // An empty name is written as "" so the stored choice is cleared rather than left over
          // from an earlier run.
          if (!string.IsNullOrEmpty(druckParameter2017.oZusatzanschreiben.Kurzbrieftextbaustein))
          {
            RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", druckParameter2017.oZusatzanschreiben.Kurzbrieftextbaustein, filepath);
          }
          else
          {
            RARuntime.Instance.RAPutProfile("E-Versand", "Kurzbriefbaustein", "", filepath);
          }

          if (!string.IsNullOrEmpty(druckParameter2017.oZusatzanschreiben.GrussformelMandant))
          {
            RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", druckParameter2017.oZusatzanschreiben.GrussformelMandant, filepath);
          }
          else
          {
            RARuntime.Instance.RAPutProfile("E-Versand", "Grussformel", "", filepath);
          }
        }
        catch (Exception ex)
        {
          // Any failure while reading the text blocks is only traced. Sending continues with
          // whatever mailText was built up to that point.
          if (xpTrace.RADebugFlag())
          {
            xpTrace.Monitor("EVersandKTV", "KB_GR_Read_Set", ex.Message);
          }
        }
      }

      // Rebuilt on every call, so a second call sends the documents once, not twice.
      attachmentList.Clear();
      foreach (EGVPDocumentsItem egvpDocumentsItem in druckParameter2017.oAnlagen)
      {
        // Only the first document becomes Schriftsatz and every later one becomes Anlage. Example:
        // oAnlagen [brief, a1, a2] → Schriftsatz, Anlage, Anlage.
        if (attachmentList.Count() == 0)
        {
          attachmentList.Add(new Anlage(egvpDocumentsItem.FilePath, egvpDocumentsItem.Bemerkung, Anlage.AnlagenTyp.Schriftsatz));
        }
        else
        {
          attachmentList.Add(new Anlage(egvpDocumentsItem.FilePath, egvpDocumentsItem.Bemerkung, Anlage.AnlagenTyp.Anlage));
        }
      }

      foreach (Adressat adressat in druckParameter2017.AdressatenEVersand)
      {
        // Addressees that are not selected are skipped entirely.
        if (adressat.IsSelected)
        {
          try
          {
            // Looked up per addressee. Its Type is used only for the Adobe-encryption check below.
            CommunicationChannel communicationChannel = new CommunicationChannel(adressat.Adressnummer);
            // The beA channel is used only when a beA sender was supplied, even if the addressee's
            // Bea flag is set.
            if (adressat.Bea && druckParameter2017.beaAbsender != null)
            {
              Selvolio.beA.Export.Absender absender = druckParameter2017.beaAbsender;
              Selvolio.beA.Export.Empfaenger empfaenger;

              // Several recipient entries can share one BeaId. The choice is narrowed step by
              // step: first by the entry's Betreff occurring in the addressee's display name, then
              // by the addressee's display name occurring in the entry's display name, then by the
              // entry's display name starting with the participant code. Where no step narrows it,
              // the first entry with the BeaId is used.
              if (druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId).Count() > 1)
              {
                // The containment runs this way round: the addressee's display name must contain
                // the entry's Betreff. Example: two entries with Betreff "X" and "Y" and display
                // "Klage Y" → count 1 → the "Y" entry.
                int count = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && adressat.Anzeigename.Contains(x.Betreff)).Count(); //Betreff
                if (count > 1)
                {
                  // Here the direction is reversed: the entry's display name must contain the
                  // addressee's full display name.
                  int count2 = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && x.Anzeigename.Contains(adressat.Anzeigename)).Count(); //Betreff + Anzeigename
                  if (count2 > 1)
                  {
                    // Participant-code prefix as the last tie-breaker. Without a match, the first
                    // display-name match is taken.
                    if (druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && x.Anzeigename.Contains(adressat.Anzeigename) && x.Anzeigename.StartsWith(adressat.Beteiligtenkuerzel)).Count() > 0)
                    {
                      empfaenger = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && x.Anzeigename.Contains(adressat.Anzeigename) && x.Anzeigename.StartsWith(adressat.Beteiligtenkuerzel)).First();
                    }
                    else
                    {
                      empfaenger = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && x.Anzeigename.Contains(adressat.Anzeigename)).First();
                    }
                  }
                  else if (count2 == 1)
                  {
                    empfaenger = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && x.Anzeigename.Contains(adressat.Anzeigename)).First(); //Empfänger + Anzeigename im Betreff
                  }
                  else
                  {
                    empfaenger = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId).First(); //Empfänger
                  }
                }
                else if (count == 1)
                {
                  empfaenger = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && adressat.Anzeigename.Contains(x.Betreff)).First(); //Empfänger + Betreff
                }
                else if (druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && x.Anzeigename.StartsWith(adressat.Beteiligtenkuerzel)).Count() > 0)
                {
                  empfaenger = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId && x.Anzeigename.StartsWith(adressat.Beteiligtenkuerzel)).First();
                }
                else
                {
                  empfaenger = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId).First(); //Empfänger
                }
              }
              else
              {
                empfaenger = druckParameter2017.beaEmpfaengerListe.Where(x => x.BEAID == adressat.BeaId).First(); //Empfänger
              }
              // EEB is switched off for participant codes of "I" followed by a digit, or starting
              // with "GE" or "VG". Example: "I2" → false; a bare "I" or "IX" keeps the entry's
              // setting.
              if ((adressat.Beteiligtenkuerzel.StartsWith("I") && (adressat.Beteiligtenkuerzel.Length > 1 ? char.IsNumber(adressat.Beteiligtenkuerzel, 1) : false)) || adressat.Beteiligtenkuerzel.StartsWith("GE") || adressat.Beteiligtenkuerzel.StartsWith("VG"))
              {
                empfaenger.EEB = false;
              }
              send.BeA(druckParameter2017.sAktennummer, aktenbezeichnung, absender, empfaenger, attachmentList, betreff, mailText);
            }
            if (adressat.EBrief)
            {
              // Counts attachments whose lower-cased path contains no ".pdf". More than one picks
              // the plural notice and exactly one picks the singular. Example: [brief.pdf,
              // anlage.docx] → 1. Anything other than OK ends the whole send run.
              if (attachmentList.Count(x => !x.Dateipfad.ToLower().Contains(".pdf")) > 1 && communicationChannel.Type == CommunicationChannel.ChannelType.EMailAdobeEncryption)
              {
                string text = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählten Anlagen, die nicht im PDF-Format vorliegen, werden unverschlüsselt versandt.</p>";
                // The notice is wrapped in a small HTML page because QuestionDialog.Show receives
                // HTML markup.
                if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'>" + "<body style=\"font-family:Verdana;font-size:13pt;\">" + text
                                    + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.OK)
                {
                  return;
                }
              }
              else if (attachmentList.Count(x => !x.Dateipfad.ToLower().Contains(".pdf")) == 1 && communicationChannel.Type == CommunicationChannel.ChannelType.EMailAdobeEncryption)
              {
                string text = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählte Anlage, die nicht im PDF-Format vorliegt, wird unverschlüsselt versandt.</p>";
                if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'>" + "<body style=\"font-family:Verdana;font-size:13pt;\">" + text
                                    + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.OK)
                {
                  return;
                }
              }
              // With mail text, the E-Brief is sent directly with salutation, a newline and the
              // text, converted to HTML. Without it, the dialog variant is called instead.
              if (!string.IsNullOrEmpty(mailText))
              {
                send.EBrief(druckParameter2017.sAktennummer, aktenbezeichnung, adressat.Adressnummer, betreff, attachmentList, adressat.EMailAdresse, adressat.Encrypted, Helper.TextToHtml(adressat.Anrede + Environment.NewLine + mailText), adressat.BeaId);
              }
              else
              {
                send.EBriefWithDialog(druckParameter2017.sAktennummer, aktenbezeichnung, adressat.Adressnummer, betreff, attachmentList, mailText);
              }
            }
            if (adressat.EMail)
            {
              // Same Adobe-encryption notice as the E-Brief channel. Declining it here also ends
              // the whole run.
              if (attachmentList.Count(x => !x.Dateipfad.ToLower().Contains(".pdf")) > 1 && communicationChannel.Type == CommunicationChannel.ChannelType.EMailAdobeEncryption)
              {
                string text = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählten Anlagen, die nicht im PDF-Format vorliegen, werden unverschlüsselt versandt.</p>";
                if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'>" + "<body style=\"font-family:Verdana;font-size:13pt;\">" + text
                                    + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.OK)
                {
                  return;
                }
              }
              else if (attachmentList.Count(x => !x.Dateipfad.ToLower().Contains(".pdf")) == 1 && communicationChannel.Type == CommunicationChannel.ChannelType.EMailAdobeEncryption)
              {
                string text = "<p>Für den Empfänger (" + adressat.Anzeigename + ") wurde die Adobe-Verschlüsselung hinterlegt. Es können ausschließlich Dokumente im PDF-Format mit Adobe-Verschlüsselung versandt werden. Die ausgewählte Anlage, die nicht im PDF-Format vorliegt, wird unverschlüsselt versandt.</p>";
                if (QuestionDialog.Show("<html><head><meta http-equiv='content-type' content='text/html; charset=utf-8'>" + "<body style=\"font-family:Verdana;font-size:13pt;\">" + text
                                    + "</body><head></html>", "E-Versand Hinweis") != DialogButtons.OK)
                {
                  return;
                }
              }
              // Plain-text body: the addressee's salutation, a newline, then mailText (possibly
              // empty).
              send.EMail(druckParameter2017.sAktennummer, aktenbezeichnung, adressat.Adressnummer, betreff, attachmentList, adressat.EMailAdresse, adressat.Encrypted, (adressat.Anrede + Environment.NewLine + mailText));
            }
            if (adressat.EGVP)
            {
              // Built fresh from the addressee's own data instead of being picked from
              // beaEmpfaengerListe as the beA branch does.
              Selvolio.beA.Export.Empfaenger empf = new Selvolio.beA.Export.Empfaenger(
                adressat.Adressnummer,
                adressat.Anzeigename,
                adressat.EMailAdresse,
                adressat.BeaId,
                betreff,
                adressat.Beteiligtenkuerzel,
                true,
                true);
              // Fallbacks: an empty subject is replaced by the short file designation, and an
              // empty court reference by the subject. Example: betreff "" and gerichtskennzeichen
              // "" → subject aktenbezeichnung, reference "".
              send.EGVP(druckParameter2017.sAktennummer, aktenbezeichnung, sachbearbeiter, (string.IsNullOrEmpty(betreff) ? aktenbezeichnung : betreff), (string.IsNullOrEmpty(gerichtskennzeichen) ? betreff : gerichtskennzeichen), attachmentList, empf);
            }
            if (adressat.RaApp)
            {
              send.GoMailer(druckParameter2017.sAktennummer, adressat.Adressnummer, attachmentList, false);
            }
            if (adressat.Webakte)
            {
              send.WebAkte(druckParameter2017.sAktennummer, adressat.Anzeigename, betreff, attachmentList);
            }
          }
          catch (Exception ex)
          {
            // Catches per addressee, so a failure on one channel skips that addressee's later
            // channels but not the other addressees.
            if (xpTrace.RADebugFlag())
            {
              xpTrace.Monitor("EVersandKTV", "SendFiles", ex.Message);
            }
          }
        }
      }
    }

    /// <summary>
    /// Always writes with dialogresultOK true, so bOK=1 and the full parameter set go to the
    /// "_output" file.
    /// </summary>
    public void WriteOutputFile()
    {
      ReadWriteDataKTV(outFileName, ref druckParameter2017, ref speicherParameter2017, true, true);
    }

    /// <summary>
    /// Order matters here. The case number is read directly first because the Zusatzschreiben needs
    /// it, and every target object must exist before ReadWriteDataKTV writes into its fields, cover
    /// letter and oAnlagen list.
    /// </summary>
    private void ParseParamFile(string paramFileName)
    {
      try
      {
        string text;

        FileInfo fileInfo = new FileInfo(paramFileName);
        // Example: C:\tmp\job.ini → C:\tmp\job_output.ini.
        outFileName = Path.Combine(fileInfo.DirectoryName, fileInfo.Name.Replace(fileInfo.Extension, "_output" + fileInfo.Extension));

        printerList = new Dictionary<string, PrinterInfo>();
        foreach (string text2 in PrinterSettings.InstalledPrinters)
        {
          PrinterInfo printerInfo = new PrinterInfo(text2.ToString(), xpTrace);
          printerList.Add(text2.ToString(), printerInfo);
        }

        aktennummer = RARuntime.Instance.RAGetProfile("SpeichernParameter2017", "sAktennummer", "", fileInfo.FullName);
        druckDateiList = new Dictionary<string, string>();
        ansprechpartnerList = new List<int>();
        druckParameter2017 = new Druckparameter2017();
        druckParameter2017.AdressatenEVersand = new List<Adressat>();
        druckParameter2017.oZusatzanschreiben = new Zusatzschreiben(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) + "Benutzer\\32WWDRCK.INI", aktennummer, ref xpTrace, null);
        druckParameter2017.oAnlagen = new List<EGVPDocumentsItem>();
        speicherParameter2017 = new SpeichernParameter2017();
        attachmentList = new List<Anlage>();

        // Read mode. The last argument is used only when writing.
        ReadWriteDataKTV(paramFileName, ref druckParameter2017, ref speicherParameter2017, false, false);

        druckParameter2017.sAktennummer = speicherParameter2017.sAktennummer;

        adressnummer = speicherParameter2017.iAdressNummerGgfVertreter;
        betreff = speicherParameter2017.sBemerkung;
        gerichtskennzeichen = druckParameter2017.oZusatzanschreiben.Gerichtsaktenzeichen;
        sachbearbeiter = speicherParameter2017.sSachbearbeiter;
        aktenbezeichnung = druckParameter2017.oZusatzanschreiben.Aktenobjekt.sAktenkurzbezeichnung;

        text = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + "Benutzer\\" + RARuntime.Instance.RABenutzer.lNummer.ToString() + "\\RAWORD.INI";
        WerteVW_DDSpeichern werteVW_DDSpeichern = new WerteVW_DDSpeichern(ref xpTrace, text);
        werteVW_DDSpeichern.Init(speicherParameter2017, null, false, null);
        // If the print-file status is not Document_Initialized and sDDNr is set, it is registered
        // under its parent folder plus its name without extension, upper-cased. Example:
        // D:\Druck\0815\a12.rtf → "0815\A12".
        if (werteVW_DDSpeichern.Var_StatusDDundPK != WerteVW_DDSpeichern.PkStatus.Document_Initialized && !string.IsNullOrEmpty(speicherParameter2017.sDDNr))
        {
          FileInfo file = new FileInfo(speicherParameter2017.sDDNr);
          string text3 = file.Directory.Name + "\\" + file.Name.Replace(file.Extension, "");
          druckDateiList.Add(text3.ToUpper(), speicherParameter2017.sDateiExtension);
        }
        // When the file gave no reserved number, a new or reserved one is fetched and stored back,
        // so WriteOutputFile writes it out. If that key equals the one added just above,
        // Dictionary.Add throws and the catch below ends parsing.
        if (string.IsNullOrEmpty(speicherParameter2017.sReservierteDDNr))
        {
          speicherParameter2017.sReservierteDDNr = werteVW_DDSpeichern.GibNeueOderReservierteDDNummer();
          druckDateiList.Add(speicherParameter2017.sReservierteDDNr, werteVW_DDSpeichern.GetDruckdateiFormatGE());
        }
        else
        {
          druckDateiList.Add(speicherParameter2017.sReservierteDDNr, speicherParameter2017.sDateiExtension);
        }
      }
      catch (Exception ex)
      {
        // Parsing failures are only traced, and only under the debug flag. The constructor does
        // not see them.
        if (xpTrace.RADebugFlag())
        {
          xpTrace.Monitor("EVersandKTV", "ParseParamFile", ex.Message);
        }
      }
    }

    /// <summary>
    /// One helper for both directions, keyed by section and entry. A missing entry reads as "".
    /// </summary>
    private void InOutString(ref string sValue, string sEintrag, string sSektion, bool schreibmodus, string filepath)
    {
      if (schreibmodus)
      {
        RARuntime.Instance.RAPutProfile(sSektion, sEintrag, sValue, filepath);
      }
      else
      {
        sValue = RARuntime.Instance.RAGetProfile(sSektion, sEintrag, "", filepath);
      }
    }

    /// <summary>
    /// Stored as "1" or "0". Reading treats only the exact string "1" as true, so "true" or " 1"
    /// read as false. A missing entry reads as false.
    /// </summary>
    private void InOutBool(ref bool bValue, string sEintrag, string sSektion, bool schreibmodus, string filepath)
    {
      string text;
      if (schreibmodus)
      {
        text = (bValue ? "1" : "0");
        RARuntime.Instance.RAPutProfile(sSektion, sEintrag, text, filepath);
      }
      else
      {
        text = RARuntime.Instance.RAGetProfile(sSektion, sEintrag, "0", filepath);
        bValue = (text == "1");
      }
    }

    /// <summary>
    /// Reading trims the text. Missing, blank or unparsable text gives 0. Example: " 12 " → 12,
    /// "abc" → 0.
    /// </summary>
    private void InOutInt(ref int iValue, string sEintrag, string sSektion, bool schreibmodus, string filepath)
    {
      string text;
      if (schreibmodus)
      {
        text = iValue.ToString();
        RARuntime.Instance.RAPutProfile(sSektion, sEintrag, text, filepath);
      }
      else
      {
        text = RARuntime.Instance.RAGetProfile(sSektion, sEintrag, "0", filepath);
        if (string.IsNullOrWhiteSpace(text))
        {
          iValue = 0;
        }
        else if (!int.TryParse(text.Trim(), out iValue))
        {
          iValue = 0;
        }
      }
    }

    /// <summary>
    /// Stored as the enum's integer value. A missing or unparsable entry gives -1. The cast does no
    /// range check, so any stored integer becomes the enum value as it stands.
    /// </summary>
    private void InOutEmpfaengerArt(ref EmpfaengerArt eValue, string sEintrag, string sSektion, bool schreibmodus, string filepath)
    {
      string text;
      int num;
      if (schreibmodus)
      {
        num = (int)eValue;
        text = num.ToString();
        RARuntime.Instance.RAPutProfile(sSektion, sEintrag, text, filepath);
      }
      else
      {
        text = RARuntime.Instance.RAGetProfile(sSektion, sEintrag, "-1", filepath);
        if (string.IsNullOrWhiteSpace(text))
        {
          num = -1;
        }
        else if (!int.TryParse(text.Trim(), out num))
        {
          num = -1;
        }
        eValue = (EmpfaengerArt)num;
      }
    }

    /// <summary>
    /// Converted through short in both directions. A stored number outside the short range wraps on
    /// reading. Example: "65537" → (short)65537 → 1.
    /// </summary>
    private void InOutSaveFormat(ref SaveFormat eValue, string sEintrag, string sSektion, bool schreibmodus, string filepath)
    {
      string text;
      int num;
      if (schreibmodus)
      {
        num = (int)(short)eValue;
        text = num.ToString();
        RARuntime.Instance.RAPutProfile(sSektion, sEintrag, text, filepath);
      }
      else
      {
        text = RARuntime.Instance.RAGetProfile(sSektion, sEintrag, "0", filepath);
        if (string.IsNullOrWhiteSpace(text))
        {
          num = 0;
        }
        else if (!int.TryParse(text.Trim(), out num))
        {
          num = 0;
        }
        eValue = (SaveFormat)(short)num;
      }
    }

    /// <summary>
    /// A single key list serves both directions, so read and write stay symmetric by construction.
    /// The flag picks the direction. Reading also fills the court reference, while writing stores
    /// bOK first and stops there when dialogresultOK is false. When writing, some groups are
    /// skipped while their gating value is off, but reading always visits every key.
    /// </summary>
    public void ReadWriteDataKTV(string filepath, ref Druckparameter2017 druckparameter, ref SpeichernParameter2017 saveparam, bool schreibmodus, bool dialogresultOK)
    {

      string text = null;
      string text2 = "EVersand";

      if (!schreibmodus)
      {
        InOutString(ref text, "sGerichtsaktenzeichen", text2, schreibmodus, filepath);
        druckparameter.oZusatzanschreiben.Gerichtsaktenzeichen = text;
      }
      else
      {
        // When false, the output holds only bOK=0 in section EVersand.
        InOutBool(ref dialogresultOK, "bOK", text2, schreibmodus, filepath);
        if (!dialogresultOK)
        {
          return;
        }
      }

      text2 = "Druckparameter2017";
      InOutInt(ref druckparameter.iAnzLAbschrift, "iAnzLAbschrift", text2, schreibmodus, filepath);

      // The copy printer and tray settings are written only when at least one copy is set. They
      // are always read.
      if (!schreibmodus || druckparameter.iAnzLAbschrift > 0)
      {
        InOutString(ref druckparameter.strDruckerLAbschrift, "strDruckerLAbschrift", text2, schreibmodus, filepath);
        InOutString(ref druckparameter.strSchachtS1LAbschrift, "strSchachtS1LAbschrift", text2, schreibmodus, filepath);
        InOutString(ref druckparameter.strSchachtFLAbschrift, "strSchachtFLAbschrift", text2, schreibmodus, filepath);
        InOutBool(ref druckparameter.bDuplexLAbschrift, "bDuplexLAbschrift", text2, schreibmodus, filepath);
        InOutBool(ref druckparameter.bDuplexS1LAbschrift, "bDuplexS1LAbschrift", text2, schreibmodus, filepath);
        InOutBool(ref druckparameter.bDuplexFLAbschrift, "bDuplexFLAbschrift", text2, schreibmodus, filepath);
      }

      text2 = "SpeichernParameter2017";
      InOutString(ref saveparam.sAktennummer, "sAktennummer", text2, schreibmodus, filepath);
      InOutInt(ref saveparam.iAdressNummerGgfVertreter, "iAdressNummerGgfVertreter", text2, schreibmodus, filepath);
      InOutString(ref saveparam.sSachbearbeiter, "sSachBearbeiter", text2, schreibmodus, filepath);

      InOutBool(ref saveparam.bMitDruckdatei, "bMitDruckdatei", text2, schreibmodus, filepath);
      InOutBool(ref saveparam.bMitEAkte, "bMitEAkte", text2, schreibmodus, filepath);
      InOutBool(ref saveparam.bMitTextverzeichnis, "bMitTextverzeichnis", text2, schreibmodus, filepath);

      // The remaining save fields are written only when at least one of these three flags is on.
      // When reading, they are always filled.
      if (!schreibmodus || saveparam.bMitDruckdatei || saveparam.bMitEAkte || saveparam.bMitTextverzeichnis)
      {
        InOutString(ref saveparam.sBemerkung, "sBemerkung", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sAbsenderEmpfaenger, "sAbsenderEmpfaenger", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sRubrik, "sRubrik", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sSchlagwort, "sSchlagwort", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sUnterordner, "sUnterordner", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sDKSvonAn, "sDKSvonAn", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sDateiExtension, "sDateiExtension", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sDDNr, "sDDNr", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sReservierteDDNr, "sReservierteDDNr", text2, schreibmodus, filepath);
        InOutString(ref saveparam.sPostkorbOUT, "sPostkorbOUT", text2, schreibmodus, filepath);

        InOutInt(ref saveparam.iPostkorbIN, "iPostkorbIN", text2, schreibmodus, filepath);

        InOutEmpfaengerArt(ref saveparam.eEmpfaengerArt, "eEmpfaengerArt", text2, schreibmodus, filepath);
        InOutSaveFormat(ref saveparam.eSaveFormat, "eSaveFormat", text2, schreibmodus, filepath);
        InOutInt(ref saveparam.iWorkprogressStatus2, "iWorkprogressStatus2", text2, schreibmodus, filepath);
        InOutInt(ref saveparam.iID, "iID", text2, schreibmodus, filepath);
        InOutInt(ref saveparam.iResult, "iResult", text2, schreibmodus, filepath);
        InOutBool(ref saveparam.bELO, "bELO", text2, schreibmodus, filepath);
        InOutBool(ref saveparam.bWebAkte, "bWebAkte", text2, schreibmodus, filepath);
        InOutBool(ref saveparam.bSofortnachricht, "bSofortnachricht", text2, schreibmodus, filepath);
        InOutBool(ref saveparam.bDocumentIsReadOnly, "bDocumentIsReadOnly", text2, schreibmodus, filepath);
        InOutBool(ref saveparam.bHatUnerledigteVerfugungen, "bHatUnerledigteVerfugungen", text2, schreibmodus, filepath);
      }

      // Buffers shared by every loop pass. On reading, each helper overwrites them, so a missing
      // entry yields "" or 0 rather than the previous item's value.
      string filepath2 = null;
      string bemerkung = null;
      int druckziel = 0;
      int kopien = 1;
      text2 = "Anlagen";

      if (schreibmodus)
      {
        int anzAnlagen = druckparameter.oAnlagen.Count();
        InOutInt(ref anzAnlagen, "Anzahl", text2, true, filepath);
        if (anzAnlagen > 0)
        {
          for (int i = 0; i < anzAnlagen; i++)
          {
            // Three-digit index prefix. Example: i = 0 → "000_FilePath", i = 12 → "012_Kopien".
            string str = i.ToString("000") + "_";
            filepath2 = druckparameter.oAnlagen[i].FilePath;
            bemerkung = druckparameter.oAnlagen[i].Bemerkung;
            druckziel = Convert.ToInt32(druckparameter.oAnlagen[i].Druckziel);
            // An empty copy count is written as 0. Any other value goes through Convert.ToInt32,
            // which throws on non-numeric text.
            if (string.IsNullOrEmpty(druckparameter.oAnlagen[i].Kopien))
            {
              kopien = 0;
            }
            else
            {
              kopien = Convert.ToInt32(druckparameter.oAnlagen[i].Kopien);
            }
            InOutString(ref filepath2, str + "FilePath", text2, true, filepath);
            InOutString(ref bemerkung, str + "Bemerkung", text2, true, filepath);
            InOutInt(ref druckziel, str + "DruckZiel", text2, true, filepath);
            InOutInt(ref kopien, str + "Kopien", text2, true, filepath);
          }
        }
      }
      else
      {
        int anzAnlagen = 0;
        InOutInt(ref anzAnlagen, "Anzahl", text2, false, filepath);
        // A missing Anzahl reads as 0, so no items are added. Items are appended to the existing
        // oAnlagen list, not written into a fresh one.
        if (anzAnlagen > 0)
        {
          for (int i = 0; i < anzAnlagen; i++)
          {
            string str = i.ToString("000") + "_";
            InOutString(ref filepath2, str + "FilePath", text2, false, filepath);
            InOutString(ref bemerkung, str + "Bemerkung", text2, false, filepath);
            InOutInt(ref druckziel, str + "DruckZiel", text2, false, filepath);
            InOutInt(ref kopien, str + "Kopien", text2, false, filepath);
            EGVPDocumentsItem eGVPDocumentsItem = new EGVPDocumentsItem();
            eGVPDocumentsItem.FilePath = filepath2;
            eGVPDocumentsItem.Bemerkung = bemerkung;
            // Cast without a range check. Kopien goes back to a string, so an empty count that was
            // written as 0 returns as "0".
            eGVPDocumentsItem.Druckziel = (DruckZiel)druckziel;
            eGVPDocumentsItem.Kopien = kopien.ToString();
            druckparameter.oAnlagen.Add(eGVPDocumentsItem);
          }
        }
      }
    }
  }
}
