/*
 * Routes a case's files to one of several outgoing channels: beA messages, an E-Brief in the
 * Postausgang or in the E-Brief dialog, plain e-mail, the EGVP signature folder, an external
 * mailer process, an OfficeApp outbox archive, the client portal and the WebAkte. Several
 * overloads only fill in default arguments, or convert the local Anlage list into the beA export
 * Anlage type, and then forward. Subject lines are built from the case number, the case name and
 * the given betreff, in some paths through EMailBetreffProvider. Text containing "<" is passed
 * through XPlatzhalter.ReplaceRubrumWDM. The only instance state is dmsDocumentList: WebAkte
 * resets it, its save dialog's event handler fills it, and WebAkte then reads it back.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml;
using Selvolio.beA.Export;
// galvolin.tvp declares an Absender and an Empfaenger of its own (xdomea); the beA ones are meant here.
using Absender = Selvolio.beA.Export.Absender;
using Empfaenger = Selvolio.beA.Export.Empfaenger;
using Selvolio.Rmo.OnlineMandantenportal.Client;
using Selvolio.Rmo.OnlineMandantenportal.Interface.Data;
using galvolin.bu.dms.Data;
using galvolin.bu.dms.View;
using SELVOLIO.SA.Central.Crypto;
using galvolin.bu.wdm;
using galvolin.common.ramain;
using galvolin.stm;
using galvolin.tvp;
using galvolin.tvp.ui;

namespace Selvolio.Central.EVersand
{
    /// <summary>
    /// Apart from dmsDocumentList, every send method creates its own helper objects, so calls do
    /// not depend on one another except through that field.
    /// </summary>
    public class Send
    {
        /// <summary>
        /// Created at the start of each WebAkte call and filled by DmsSaveDialog_DMSDocumentAdded
        /// while the save dialog is open. WebAkte reads it once the dialog closes with OK.
        /// </summary>
        DMSDocumentList dmsDocumentList;

        #region BeA

        /// <summary>
        /// Diese Methode versendet eine BeA-Nachricht mit den übergebenen Parametern. Sofern der Anhang nicht signatur-gesichert werden kann, wird der gesamte Vorgang abgebrochen. Eine entsprechende Warnung wird im Debuglog vermerkt.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="beaAbsender">Das beA-Absender Objekt</param>
        /// <param name="beaEmpfaenger">Das beA-Empfaenger Objekt</param>
        /// <param name="beaAnlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        public void BeA(string aktennummer, string aktenbezeichnung, Absender beaAbsender, Empfaenger beaEmpfaenger, List<Selvolio.beA.Export.Anlage> beaAnlagenliste)
        {
            // Passes the already converted beA attachment list through unchanged. Unlike the
            // betreff/body overloads, it runs no placeholder replacement on beaEmpfaenger.Betreff.
            new Message().Send(aktennummer: aktennummer, aktenbezeichnung: aktenbezeichnung, beaAbsender: beaAbsender, beaEmpfaenger: beaEmpfaenger, beaAnlagenliste: beaAnlagenliste);
        }
        /// <summary>
        /// Diese Methode versendet eine BeA-Nachricht mit den übergebenen Parametern.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="beaAbsender">Das beA-Absender Objekt</param>
        /// <param name="beaEmpfaenger">Das beA-Empfaenger Objekt</param>
        /// <param name="beaAnlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="forceAttachmentSignature">Wird auf true gesetzt, falls eine Anlage signiert wird sollte</param>
        public void BeA(string aktennummer, string aktenbezeichnung, Absender beaAbsender, Empfaenger beaEmpfaenger, List<Anlage> anlagenliste, bool forceAttachmentSignature)
        {
            // Forwards with an empty betreff and body. The eight-parameter overload therefore does
            // the conversion and the placeholder step on beaEmpfaenger.Betreff, and hands
            // forceAttachmentSignature to Message.Send.
            BeA(aktennummer, aktenbezeichnung, beaAbsender, beaEmpfaenger, anlagenliste, string.Empty, string.Empty, forceAttachmentSignature: forceAttachmentSignature);
        }
        /// <summary>
        /// Diese Methode versendet eine BeA-Nachricht mit den übergebenen Parametern. Sofern der Anhang nicht signatur-gesichert werden kann, wird der gesamte Vorgang abgebrochen. Eine entsprechende Warnung wird im Debuglog vermerkt.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="beaAbsender">Das beA-Absender Objek</param>
        /// <param name="beaEmpfaenger">Das beA-Empfaenger Objek</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        public void BeA(string aktennummer, string aktenbezeichnung, Absender beaAbsender, Empfaenger beaEmpfaenger, List<Anlage> anlagenliste)
        {
            // Converts each local Anlage into the beA export type. Only Schriftsatz keeps its
            // type; every other AnlagenTyp value becomes AnlagenTyp.Anlage. List order is kept,
            // and an empty list gives Message.Send an empty list.
            List<Selvolio.beA.Export.Anlage> beaAnlagenliste = new List<Selvolio.beA.Export.Anlage>();

            foreach (Anlage anlage in anlagenliste)
            {
                if (anlage.Typ == Anlage.AnlagenTyp.Schriftsatz)
                    beaAnlagenliste.Add(item: new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, Selvolio.beA.Export.Anlage.AnlagenTyp.Schriftsatz));
                else
                    beaAnlagenliste.Add(new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, Selvolio.beA.Export.Anlage.AnlagenTyp.Anlage));
            }

            // This overload leaves beaEmpfaenger.Betreff untouched, so any placeholders in it
            // reach Message.Send as they are. Only the overloads with betreff and body resolve
            // them.
            new Message().Send(aktennummer: aktennummer, aktenbezeichnung: aktenbezeichnung, beaAbsender: beaAbsender, beaEmpfaenger: beaEmpfaenger, beaAnlagenliste: beaAnlagenliste);
        }
        /// <summary>
        /// Diese Methode versendet eine BeA-Nachricht mit den übergebenen Parametern. Sofern der Anhang nicht signatur-gesichert werden kann, wird der gesamte Vorgang abgebrochen. Eine entsprechende Warnung wird im Debuglog vermerkt.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="beaAbsender">Das beA-Absender Objek</param>
        /// <param name="beaEmpfaenger">Das beA-Empfaenger Objek</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="betreff">Eine Liste von Nachrichtenbetreffs</param>
        /// <param name="body">Ein Nachrichteninhalt</param>
        public void BeA(string aktennummer, string aktenbezeichnung, Absender beaAbsender, Empfaenger beaEmpfaenger, List<Anlage> anlagenliste, string betreff, string body)
        {
            // Same conversion as the five-parameter overload: Schriftsatz stays Schriftsatz, and
            // anything else is sent as Anlage.
            List<Selvolio.beA.Export.Anlage> beaAnlagenliste = new List<Selvolio.beA.Export.Anlage>();

            foreach (Anlage anlage in anlagenliste)
            {
                if (anlage.Typ == Anlage.AnlagenTyp.Schriftsatz)
                    beaAnlagenliste.Add(new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, Selvolio.beA.Export.Anlage.AnlagenTyp.Schriftsatz));
                else
                    beaAnlagenliste.Add(item: new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, Selvolio.beA.Export.Anlage.AnlagenTyp.Anlage));
            }

            Message msg = new Message();

            // Replacement runs only when the recipient subject contains "<", so a plain subject
            // never creates an XPlatzhalter. The result is written back into
            // beaEmpfaenger.Betreff, which travels to Message.Send with the recipient. The
            // separate betreff argument is not run through the replacement.
            if (beaEmpfaenger.Betreff.Contains("<"))
            {
                using (XPlatzhalter xPlatzhalter = new XPlatzhalter())
                {
                    // The mode is assigned before ReplaceRubrumWDM is called, so that call already
                    // runs under RUNNING_BACKGROUND.
                    xPlatzhalter.xmodus = XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.RUNNING_BACKGROUND;
                    // A fresh clsAkte is handed in by ref together with aktennummer. No case is
                    // loaded in this method beforehand, so the call works from the case number and
                    // this empty object.
                    clsAkte akte = new clsAkte();
                    beaEmpfaenger.Betreff = xPlatzhalter.ReplaceRubrumWDM(ref akte, aktennummer, beaEmpfaenger.Betreff, string.Empty);
                    // The reference is dropped while still inside the using block, and the
                    // XPlatzhalter is disposed right after.
                    akte = null;
                }
            }
            // betreff and body reach Message.Send unchanged; only the recipient subject went
            // through placeholder replacement.
            msg.Send(aktennummer: aktennummer, aktenbezeichnung: aktenbezeichnung, beaAbsender: beaAbsender, beaEmpfaenger: beaEmpfaenger, beaAnlagenliste: beaAnlagenliste, betreff: betreff, body: body);
        }
        /// <summary>
        /// Diese Methode versendet eine BeA-Nachricht mit den übergebenen Parametern. Sofern der Anhang nicht signatur-gesichert werden kann, wird der gesamte Vorgang abgebrochen. Eine entsprechende Warnung wird im Debuglog vermerkt.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="beaAbsender">Das beA-Absender Objek</param>
        /// <param name="beaEmpfaenger">Das beA-Empfaenger Objek</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="betreff">Eine Liste von Nachrichtenbetreffs</param>
        /// <param name="body">Ein Nachrichteninhalt</param>
        /// <param name="forceAttachmentSignature">Wird auf true gesetzt, falls eine Anlage signiert wird sollte</param>
        public void BeA(string aktennummer, string aktenbezeichnung, Absender beaAbsender, Empfaenger beaEmpfaenger, List<Anlage> anlagenliste, string betreff, string body, bool forceAttachmentSignature)
        {
            // Same conversion as the other list overloads: Schriftsatz keeps its type, and every
            // other value becomes Anlage.
            List<Selvolio.beA.Export.Anlage> beaAnlagenliste = new List<Selvolio.beA.Export.Anlage>();

            foreach (Anlage anlage in anlagenliste)
            {
                if (anlage.Typ == Anlage.AnlagenTyp.Schriftsatz)
                    beaAnlagenliste.Add(new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, Selvolio.beA.Export.Anlage.AnlagenTyp.Schriftsatz));
                else
                    beaAnlagenliste.Add(new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, Selvolio.beA.Export.Anlage.AnlagenTyp.Anlage));
            }

            Message msg = new Message();

            // Same placeholder step as the seven-parameter overload. The only difference in this
            // overload is the forceAttachmentSignature argument passed on below.
            if (beaEmpfaenger.Betreff.Contains("<"))
            {
                using (XPlatzhalter xPlatzhalter = new XPlatzhalter())
                {
                    xPlatzhalter.xmodus = XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.RUNNING_BACKGROUND;
                    clsAkte akte = new clsAkte();
                    beaEmpfaenger.Betreff = xPlatzhalter.ReplaceRubrumWDM(ref akte, aktennummer, beaEmpfaenger.Betreff, string.Empty);
                    akte = null;
                }
            }

            // The flag is forwarded as given. The overloads that have no such parameter call
            // Message.Send without it.
            msg.Send(aktennummer: aktennummer, aktenbezeichnung: aktenbezeichnung, beaAbsender: beaAbsender, beaEmpfaenger: beaEmpfaenger, beaAnlagenliste: beaAnlagenliste, betreff: betreff, 
                body: body, forceAttachmentSignature: forceAttachmentSignature);
        }
        #endregion

        #region EBrief
        /// <summary>
        /// Diese Methode versendet einen E-Brief mit den übergebenen Parametern. Der E-Brief wird dabei nicht direkt in den Postausgang gelegt, sondern im E-Brief Dialog (RAEBriefNeuDialog) geöffnet. 
        /// So hat der Benutzer die Möglichkeit den E-Brief vor Absenden noch einmal zu kontrollieren und zu bearbeiten (Empfänger ergänzen, verschlüsseln usw.).
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="betreff">Betreff</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="body">Body</param>
        public void EBriefWithDialog(string aktennummer, string aktenbezeichnung, int adressnummer, string betreff, List<Anlage> anlagenliste, string body)
        {
            // Defaults disableVOffice to false, so a non-empty body goes to Nachrichtentext rather
            // than MailBenutzerparameterText.
            EBriefWithDialog(aktennummer, aktenbezeichnung, adressnummer, betreff,  anlagenliste,  body, false);
        }
        /// <summary>
        /// Diese Methode versendet einen E-Brief mit den übergebenen Parametern. Der E-Brief wird dabei nicht direkt in den Postausgang gelegt, sondern im E-Brief Dialog (RAEBriefNeuDialog) geöffnet. 
        /// So hat der Benutzer die Möglichkeit den E-Brief vor Absenden noch einmal zu kontrollieren und zu bearbeiten (Empfänger ergänzen, verschlüsseln usw.).
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="betreff">Betreff</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="body">Body</param>
        /// <param name="disableVOffice">SachgebietsUmlage Versand.</param>
        public void EBriefWithDialog(string aktennummer, string aktenbezeichnung, int adressnummer, string betreff, List<Anlage> anlagenliste, string body, bool disableVOffice)
        {
            // The dialog object is disposed when OpenEBriefDirect returns, so everything it needs
            // has to be set on it before that call.
            using (RAEBriefNeu raEBriefNeu = new RAEBriefNeu("E-Brief über E-Versand"))
            {
                raEBriefNeu.AbsenderAktenNummer = aktennummer;

                // When the provider is set to user-defined subjects and a case number is given,
                // the case is loaded and the provider builds the base subject. Otherwise the
                // subject is put together directly from the case number, the case name and
                // betreff.
                EMailBetreffProvider betreffProvider = new EMailBetreffProvider();

                if (betreffProvider.UseUserdefined && !string.IsNullOrEmpty(aktennummer))
                {
                    clsAktenroutinen aktenroutinen = new clsAktenroutinen();

                    clsAkte akte = new clsAkte();
                    // Reads the case with the flags ObjektKopf, Beteiligte, Rechtsgrundlagen,
                    // Verantwortliche and Verfahrensrechtsverhaeltnis combined, and with
                    // blockierenAktivieren false. The object created on the line above is replaced
                    // by this result.
                    akte = aktenroutinen.getakte_net(aktennummer, (clsAktenroutinen.raEnumlleseart)(clsAktenroutinen.raEnumlleseart.ObjektKopf | clsAktenroutinen.raEnumlleseart.Beteiligte | clsAktenroutinen.raEnumlleseart.Rechtsgrundlagen | clsAktenroutinen.raEnumlleseart.Verantwortliche | clsAktenroutinen.raEnumlleseart.Verfahrensrechtsverhaeltnis), blockierenAktivieren: false);
                    betreffProvider.SetAkte(akte);

                    if (betreffProvider.IsBeteiligtenbetreffNeeded)
                    {
                        // Looks for the party whose lAdressnummer equals adressnummer. With
                        // several matches only the first is used. With none, no party subject
                        // lines are set and the provider builds its subject without them.
                        clsAktenbeteiligter clsAktenbeteiligter = akte.colAktenbeteiligte.Where(x => x.lAdressnummer == adressnummer).FirstOrDefault();
                        if (clsAktenbeteiligter != null)
                            betreffProvider.SetBeteiligtenbetreff(clsAktenbeteiligter.sBetreffzeile1, clsAktenbeteiligter.sBetreffzeile2, clsAktenbeteiligter.sBetreffzeile3);
                    }

                    // The provider's subject is the base. A non-empty betreff replaces it when
                    // betreff already contains the case number or case name; otherwise it is
                    // appended after " - ". For example, a base "123/24 Kaufvertrag" and betreff
                    // "Klage" give "123/24 Kaufvertrag - Klage".
                    raEBriefNeu.Betreff = betreffProvider.EMailBetreff;

                    if (!string.IsNullOrEmpty(betreff))
                    {
                        if (betreff.Contains(aktennummer) || betreff.Contains(aktenbezeichnung))
                            raEBriefNeu.Betreff = betreff;
                        else
                            raEBriefNeu.Betreff += " - " + betreff;
                    }
                }
                else
                {
                    // Example with aktennummer "123/24", aktenbezeichnung "Kaufvertrag" and
                    // betreff "Klage": the result is "123/24 - Kaufvertrag - Klage". With betreff
                    // "Klage 123/24", betreff is taken as it is, because it already contains the
                    // case number. With an empty aktennummer and betreff "Klage", the subject is
                    // just "Klage".
                    if (!string.IsNullOrEmpty(aktennummer) && !string.IsNullOrEmpty(betreff))
                    {
                        if (betreff.Contains(aktennummer) || betreff.Contains(aktenbezeichnung))
                            raEBriefNeu.Betreff = betreff;
                        else
                            raEBriefNeu.Betreff = aktennummer + " - " + aktenbezeichnung + " - " + betreff;
                    }
                    else
                        if (string.IsNullOrEmpty(aktennummer) && !string.IsNullOrEmpty(betreff))
                            raEBriefNeu.Betreff = betreff;
                        else
                        {
                            // Reached when betreff is empty, for example "123/24" and
                            // "Kaufvertrag" with betreff "" give "123/24 - Kaufvertrag". In that
                            // case the conditional appends nothing.
                            raEBriefNeu.Betreff = aktennummer + " - " + aktenbezeichnung;
                            raEBriefNeu.Betreff += betreff != string.Empty ? " - " + betreff : string.Empty;
                        }
                }

                // Replacement runs on the finished subject, so placeholders from betreff and from
                // the provider's subject are both resolved. A subject without "<" skips this step.
                if (raEBriefNeu.Betreff.Contains("<"))
                {
                    using (XPlatzhalter xPlatzhalter = new XPlatzhalter())
                    {
                        xPlatzhalter.xmodus = XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.RUNNING_BACKGROUND;
                        clsAkte akte = new clsAkte();
                        raEBriefNeu.Betreff = xPlatzhalter.ReplaceRubrumWDM(ref akte, aktennummer, raEBriefNeu.Betreff, string.Empty);
                        akte = null;
                    }
                }

                // The sender is the standard mail account wrapped in angle brackets: an account
                // name X becomes "<X>".
                raEBriefNeu.From = String.Format("<{0}>", MailAcounts.GetStandardMailAccount());

                CommunicationChannel ccEmpfaenger = new CommunicationChannel(adressnummer);

                // Each call gets its own folder in the temp path. It is named by a new GUID in "N"
                // format (32 hex digits without hyphens), upper-cased, so copies from separate
                // calls cannot meet.
                string tmpPath = Path.GetTempPath() + "\\" + Guid.NewGuid().ToString("N").ToUpper();

                Directory.CreateDirectory(tmpPath);

                // Only the copies made below are attached. Whatever the dialog does with attached
                // files under DeleteAttachments therefore affects the temporary copies, never the
                // originals listed in anlagenliste.
                raEBriefNeu.DeleteAttachments = true;

                foreach (Anlage anlage in anlagenliste)
                {
                    // Each file keeps its own name inside the temp folder. Two attachments with
                    // the same file name make the second File.Copy throw, because File.Copy
                    // without the overwrite argument refuses an existing target.
                    string fileName = Path.Combine(tmpPath, Path.GetFileName(anlage.Dateipfad));

                    File.Copy(anlage.Dateipfad, fileName);

                    raEBriefNeu.AddAttachment = fileName;
                }

                // With disableVOffice, the body goes into MailBenutzerparameterText even when it
                // is empty. Without it, an empty body is skipped and Nachrichtentext is left
                // untouched.
                if (disableVOffice)
                {
                    raEBriefNeu.DisableVOffice = disableVOffice;
                    raEBriefNeu.MailBenutzerparameterText = body;
                }
                else
                {
                    if (body != string.Empty)
                        raEBriefNeu.Nachrichtentext = body;
                }

                // The dialog receives exactly one address entry. Its key is adressnummer negated,
                // so 4711 becomes -4711, and its value is "ohne".
                var adressen = new Dictionary<int, string>();
                adressen.Add(adressnummer * -1, "ohne");
                raEBriefNeu.Adressen = adressen;
                // This method does not send anything itself. The prepared E-Brief is handed to the
                // dialog by this call, and the user reviews and sends it from there.
                raEBriefNeu.OpenEBriefDirect();
            }
        }

        /// <summary>
        /// Diese Methode versendet einen E-Brief mit den übergebenen Parametern.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="betreff">Betreff</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="eMail">Die E-Mail-Adresse</param>
        /// <param name="encrypted">Ob Ausgehender-Versand Verschlüsselt werden soll</param>
        /// <param name="body">Body</param>
        public void EBrief(string aktennummer, string aktenbezeichnung, int adressnummer, string betreff, List<Anlage> anlagenliste, string eMail, bool encrypted, string body, string saveID)
        {
            // Builds an E-Brief and places it in the Postausgang mailbox. DeleteAttachments is
            // false here, while EGVP sets it to true on the same EBrief type.
            string error = string.Empty;
            EBrief eBrief = new EBrief();
            eBrief.Aktennummer = aktennummer;
            eBrief.Encrypted = encrypted;
            eBrief.DeleteAttachments = false;             
            eBrief.Sender = String.Format("<{0}>", MailAcounts.GetStandardMailAccount());
            eBrief.Recipient = eMail;
            eBrief.Adressnummer = adressnummer;

            // Placeholders are resolved in betreff first, so GKz and the subject built below both
            // use the resolved text.
            if (betreff.Contains("<"))
            {
                using (XPlatzhalter xPlatzhalter = new XPlatzhalter())
                {
                    xPlatzhalter.xmodus = XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.RUNNING_BACKGROUND;
                    clsAkte akte = new clsAkte();
                    betreff = xPlatzhalter.ReplaceRubrumWDM(ref akte, aktennummer, betreff, string.Empty);
                    akte = null;
                }
            }
            // GKz receives the resolved betreff unchanged, before the subject composition below
            // adds the case number or provider text.
            eBrief.GKz = betreff;

            EMailBetreffProvider betreffProvider = new EMailBetreffProvider();

            // Same subject rules as EBriefWithDialog. The difference is that here only betreff
            // went through the replacement, not the finished subject.
            if (betreffProvider.UseUserdefined && !string.IsNullOrEmpty(aktennummer))
            {
                clsAktenroutinen aktenroutinen = new clsAktenroutinen();
                
                clsAkte akte = new clsAkte();
                akte = aktenroutinen.getakte_net(aktennummer, (clsAktenroutinen.raEnumlleseart)(clsAktenroutinen.raEnumlleseart.ObjektKopf | clsAktenroutinen.raEnumlleseart.Beteiligte | clsAktenroutinen.raEnumlleseart.Rechtsgrundlagen | clsAktenroutinen.raEnumlleseart.Verantwortliche | clsAktenroutinen.raEnumlleseart.Verfahrensrechtsverhaeltnis), blockierenAktivieren: false);
                betreffProvider.SetAkte(akte);

                if (betreffProvider.IsBeteiligtenbetreffNeeded)
                {
                    clsAktenbeteiligter clsAktenbeteiligter = akte.colAktenbeteiligte.Where(x => x.lAdressnummer == adressnummer).FirstOrDefault();
                    if (clsAktenbeteiligter != null)
                        betreffProvider.SetBeteiligtenbetreff(clsAktenbeteiligter.sBetreffzeile1, clsAktenbeteiligter.sBetreffzeile2, clsAktenbeteiligter.sBetreffzeile3);
                }

                eBrief.Subject = betreffProvider.EMailBetreff;

                if (!string.IsNullOrEmpty(betreff))
                {
                    if (betreff.Contains(aktennummer) || betreff.Contains(aktenbezeichnung))
                        eBrief.Subject = betreff;
                    else
                        eBrief.Subject += " - " + betreff;
                }
            }
            else
            {
                // Example: aktennummer "123/24", aktenbezeichnung "Kaufvertrag" and betreff
                // "Mahnung" give "123/24 - Kaufvertrag - Mahnung". An empty aktennummer with the
                // same betreff gives "Mahnung".
                if (!string.IsNullOrEmpty(aktennummer) && !string.IsNullOrEmpty(betreff))
                {
                    if (betreff.Contains(aktennummer) || betreff.Contains(aktenbezeichnung))
                        eBrief.Subject = betreff;
                    else
                        eBrief.Subject = aktennummer + " - " + aktenbezeichnung + " - " + betreff;
                }
                else
                    if (string.IsNullOrEmpty(aktennummer) && !string.IsNullOrEmpty(betreff))
                        eBrief.Subject = betreff;
                    else
                    {
                        eBrief.Subject = aktennummer + " - " + aktenbezeichnung;
                        eBrief.Subject += betreff != string.Empty ? " - " + betreff : string.Empty;
                    }
            }

            // ID_beA stays empty for the Postausgang send; EGVP fills it with the recipient's
            // BEAID instead.
            eBrief.ID_beA = string.Empty;

            // The recipient's CommunicationChannel is read only when encryption is requested. Its
            // Type decides which key fields are set and whether PDFs are replaced.
            if (encrypted)
            {
                CommunicationChannel ccEmpfaenger = new CommunicationChannel(adressnummer);

                // Standard encryption sets Part1 to the sender's standard account and Part2 to the
                // channel's e-mail address. Password encryption puts the channel's password into
                // eBrief.Password. In both cases the files are listed unchanged and Encrypted
                // stays true.
                if (ccEmpfaenger.Type == CommunicationChannel.ChannelType.EBriefStandardEncryption)
                {
                    eBrief.Part1 = MailAcounts.GetStandardMailAccount();
                    eBrief.Part2 = ccEmpfaenger.EMail;
                }
                else if (ccEmpfaenger.Type == CommunicationChannel.ChannelType.EBriefPasswordEncryption)
                {
                    eBrief.Password = ccEmpfaenger.Password;
                }

                // For Adobe encryption, each PDF is replaced by the path that EncryptPDF returns,
                // protected with the channel's password. Non-PDF files in the same list are
                // attached as they are.
                if (ccEmpfaenger.Type == CommunicationChannel.ChannelType.EBriefAdobeEncryption) //pdf-Verschlüsselung
                {
                    eBrief.Encrypted = false;//Eigene Verschlüsselung muss dabei ausgeschaltet werden
                    foreach (Anlage anlage in anlagenliste)
                    {
                        // The check lower-cases the extension and looks for "pdf" inside it.
                        // ".PDF" therefore qualifies, as does any extension that contains those
                        // letters, while a file without an extension yields "" and does not.
                        if (Path.GetExtension(anlage.Dateipfad).ToLower().Contains("pdf"))
                        {
                            string pdfFileName = PDFTronLib.EncryptPDF(anlage.Dateipfad, ccEmpfaenger.Password);
                            eBrief.DocumentList.Add(new Selvolio.beA.Export.Anlage(pdfFileName, anlage.Bemerkung, anlage.Typ == Anlage.AnlagenTyp.Schriftsatz ? Selvolio.beA.Export.Anlage.AnlagenTyp.Schriftsatz : Selvolio.beA.Export.Anlage.AnlagenTyp.Anlage));
                        }
                        else
                            eBrief.DocumentList.Add(new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, anlage.Typ == Anlage.AnlagenTyp.Schriftsatz ? Selvolio.beA.Export.Anlage.AnlagenTyp.Schriftsatz : Selvolio.beA.Export.Anlage.AnlagenTyp.Anlage));
                    }
                }
                else
                {
                    // Any channel type other than Adobe lists the files unchanged. Encrypted keeps
                    // the value given by the caller.
                    foreach (Anlage anlage in anlagenliste)
                    {
                        eBrief.DocumentList.Add(new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, anlage.Typ == Anlage.AnlagenTyp.Schriftsatz ? Selvolio.beA.Export.Anlage.AnlagenTyp.Schriftsatz : Selvolio.beA.Export.Anlage.AnlagenTyp.Anlage));
                    }
                }
            }
            else
            {
                // Without encryption each file is listed unchanged: Schriftsatz keeps its type,
                // and every other AnlagenTyp becomes Anlage.
                foreach (Anlage anlage in anlagenliste)
                {
                    eBrief.DocumentList.Add(new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, anlage.Typ == Anlage.AnlagenTyp.Schriftsatz ? Selvolio.beA.Export.Anlage.AnlagenTyp.Schriftsatz : Selvolio.beA.Export.Anlage.AnlagenTyp.Anlage));
                }
            }

            // An empty body leaves HTMLBody unset.
            if (body != string.Empty)
                eBrief.HTMLBody = body;

            // SendToMailbox reports success as a bool, and the user gets one of two fixed notices
            // depending on it.
            if (eBrief.SendToMailbox(Selvolio.beA.Export.EBrief.MailboxType.POSTAUSGANG, out error))
                RARuntime.Instance.RAMsgBoxEx("Dokumente wurden in den Postausgang übertragen", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
            else
                RARuntime.Instance.RAMsgBoxEx("Dokumente konnten nicht in den Postausgang übertragen werden", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
        }

        /// <summary>
        /// Diese Methode versendet eine EMail mit den übergebenen Parametern
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="betreff">Betreff</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="eMail">Die E-Mail-Adresse</param>
        /// <param name="encrypted">Ob versendung verschlüsselt werden soll</param>
        /// <param name="body">Body</param>
        public void EMail(string aktennummer, string aktenbezeichnung, int adressnummer, string betreff, List<Anlage> anlagenliste, string eMail, bool encrypted, string body)
        {
            // The form is created in SilentMode and is switched out of it only just before
            // SendMail. eMail serves as both the display and the value entry of the single
            // recipient.
            using (frmEmail emailVersand = new galvolin.tvp.ui.frmEmail(sIniDatei: string.Empty, sHilfedatei: string.Empty, bDocxOK: true, sAufrufInstanz: "E-Versand", iTechnik: galvolin.common.@out.EMail.MAIL_KOMPONENTE.EMail_VERSAND) { SilentMode = true })
            {
                emailVersand.Absender = String.Format("<{0}>", MailAcounts.GetStandardMailAccount());
                emailVersand.Empfänger.Add(new galvolin.tvp.Helper.WerteListe(eMail, eMail, 0, 0));
                emailVersand.AktenNummer = aktennummer;

                // The subject is built into Bemerkung with the same rules as EBriefWithDialog.
                // Placeholder replacement then runs on the finished text.
                EMailBetreffProvider betreffProvider = new EMailBetreffProvider();

                if (betreffProvider.UseUserdefined && !string.IsNullOrEmpty(aktennummer))
                {
                    clsAktenroutinen aktenroutinen = new clsAktenroutinen();

                    clsAkte akte = new clsAkte();
                    akte = aktenroutinen.getakte_net(aktennummer, (clsAktenroutinen.raEnumlleseart)(clsAktenroutinen.raEnumlleseart.ObjektKopf | clsAktenroutinen.raEnumlleseart.Beteiligte | clsAktenroutinen.raEnumlleseart.Rechtsgrundlagen | clsAktenroutinen.raEnumlleseart.Verantwortliche | clsAktenroutinen.raEnumlleseart.Verfahrensrechtsverhaeltnis), blockierenAktivieren: false);
                    betreffProvider.SetAkte(akte);

                    if (betreffProvider.IsBeteiligtenbetreffNeeded)
                    {
                        clsAktenbeteiligter clsAktenbeteiligter = akte.colAktenbeteiligte.Where(x => x.lAdressnummer == adressnummer).FirstOrDefault();
                        if (clsAktenbeteiligter != null)
                            betreffProvider.SetBeteiligtenbetreff(clsAktenbeteiligter.sBetreffzeile1, clsAktenbeteiligter.sBetreffzeile2, clsAktenbeteiligter.sBetreffzeile3);
                    }

                    emailVersand.Bemerkung = betreffProvider.EMailBetreff;

                    if (!string.IsNullOrEmpty(betreff))
                    {
                        if (betreff.Contains(aktennummer) || betreff.Contains(aktenbezeichnung))
                            emailVersand.Bemerkung = betreff;
                        else
                            emailVersand.Bemerkung += " - " + betreff;
                    }
                }
                else
                {
                    if (!string.IsNullOrEmpty(aktennummer) && !string.IsNullOrEmpty(betreff))
                    {
                        if (betreff.Contains(aktennummer) || betreff.Contains(aktenbezeichnung))
                            emailVersand.Bemerkung = betreff;
                        else
                            emailVersand.Bemerkung = aktennummer + " - " + aktenbezeichnung + " - " + betreff;
                    }
                    else
                        if (string.IsNullOrEmpty(aktennummer) && !string.IsNullOrEmpty(betreff))
                        emailVersand.Bemerkung = betreff;
                    else
                    {
                        emailVersand.Bemerkung = aktennummer + " - " + aktenbezeichnung;
                        emailVersand.Bemerkung += betreff != string.Empty ? " - " + betreff : string.Empty;
                    }
                }

                if (emailVersand.Bemerkung.Contains("<"))
                {
                    using (XPlatzhalter xPlatzhalter = new XPlatzhalter())
                    {
                        xPlatzhalter.xmodus = XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.RUNNING_BACKGROUND;
                        clsAkte akte = new clsAkte();
                        emailVersand.Bemerkung = xPlatzhalter.ReplaceRubrumWDM(ref akte, aktennummer, emailVersand.Bemerkung, string.Empty);
                        akte = null;
                    }
                }

                // The body is assigned as Kurzbrieftext even when empty.
                emailVersand.Kurzbrieftext = body;

                // With encryption, a hint text file is written under a fixed name in the temp
                // folder. It is attached unless the channel uses Adobe encryption, and is deleted
                // again after sending in every encrypted case.
                if (encrypted)
                {
                    StringBuilder readme = new StringBuilder();

                    readme.AppendLine("Hinweis: Diese Textdatei wurde automatisch am " + System.DateTime.Now + " durch den SELVOLIO E-Versand erzeugt.");
                    readme.AppendLine("");
                    readme.AppendLine("Die verschlüsselten Dateianlagen können entweder mit dem OutlookAddin 'SELVOLIO RA Krypt' oder mit dem Programm 'SELVOLIO Decrypter' entschlüsselt werden.");
                    readme.AppendLine("");
                    readme.AppendLine("Link zum Download von 'SELVOLIO RA Krypt': https://downloads.example/rakryptsetup");
                    readme.AppendLine("Link zum Download von 'SELVOLIO Decrypter': https://downloads.example/downloads/");
                    readme.AppendLine("");
                    readme.AppendLine("Ihr SELVOLIO Team");

                    if (System.IO.File.Exists(Path.GetTempPath() + "SelvoLio_Hinweis.txt"))
                        File.Delete(Path.GetTempPath() + "SelvoLio_Hinweis.txt");

                    // The using block closes the hint file before it is attached below.
                    using (StreamWriter outputFile = new StreamWriter(Path.GetTempPath() + "SelvoLio_Hinweis.txt"))
                    {
                        outputFile.Write(readme);
                    }

                    // The recipient's channel type is read once and decides, for every attachment,
                    // how that attachment is protected.
                    CommunicationChannel ccEmpfangsadresse = new CommunicationChannel(adressnummer);

                    foreach (Anlage anlage in anlagenliste)
                    {
                        // Standard encryption writes an encrypted copy next to the original at
                        // path + ".rmc", so "C:\Akte\brief.pdf" yields "C:\Akte\brief.pdf.rmc".
                        // The password comes from CreateDefaultPasswordForEncryption for that
                        // path, together with FLAG_AP. The copy is attached in place of the
                        // original.
                        if (ccEmpfangsadresse.Type == CommunicationChannel.ChannelType.EMailStandardEncryption || ccEmpfangsadresse.Type == CommunicationChannel.ChannelType.MeinRechtAppStandardEncryption)
                        {
                            RMCryptor.Encrypt(anlage.Dateipfad, anlage.Dateipfad + ".rmc", RMCryptor.CreateDefaultPasswordForEncryption(anlage.Dateipfad), RMCryptor.FLAG_AP);
                            emailVersand.SetAnlage(anlage.Bemerkung, anlage.Dateipfad + ".rmc", false);
                        }
                        else
                            if (ccEmpfangsadresse.Type == CommunicationChannel.ChannelType.EMailPasswordEncryption || ccEmpfangsadresse.Type == CommunicationChannel.ChannelType.MeinRechtAppPasswordEncryption)
                        {
                            // Password encryption writes the same ".rmc" copy, but with the
                            // password stored on the recipient's channel.
                            RMCryptor.Encrypt(anlage.Dateipfad, anlage.Dateipfad + ".rmc", ccEmpfangsadresse.Password);
                            emailVersand.SetAnlage(anlage.Bemerkung,  anlage.Dateipfad + ".rmc", false);
                        }
                        else
                            if (ccEmpfangsadresse.Type == CommunicationChannel.ChannelType.EMailAdobeEncryption || ccEmpfangsadresse.Type == CommunicationChannel.ChannelType.MeinRechtAppAdobeEncryption)
                        {
                            // Adobe encryption protects only PDFs, using EncryptPDF with the
                            // channel's password; other files are attached unencrypted. A channel
                            // type outside these three groups attaches nothing for the file.
                            if (Path.GetExtension(anlage.Dateipfad).ToLower().Contains("pdf"))
                            {
                                string pdfFileName = PDFTronLib.EncryptPDF(anlage.Dateipfad, ccEmpfangsadresse.Password);
                                emailVersand.SetAnlage(anlage.Bemerkung, pdfFileName, false);
                            }
                            else
                                emailVersand.SetAnlage(anlage.Bemerkung, anlage.Dateipfad, false);
                        }
                    }

                    // For Adobe channels the hint file is still written and deleted, but it is not
                    // attached.
                    if (ccEmpfangsadresse.Type != CommunicationChannel.ChannelType.EMailAdobeEncryption && ccEmpfangsadresse.Type != CommunicationChannel.ChannelType.MeinRechtAppAdobeEncryption) //AdobeHinweis nur anhängen, wenn nicht Adobe-Verschlüsselt wird
                        emailVersand.SetAnlage("Hinweis", Path.GetTempPath() + "SelvoLio_Hinweis.txt", false);
                }
                else
                {
                    // Unencrypted: each original file is attached under its Bemerkung.
                    foreach (Anlage anlage in anlagenliste)
                        emailVersand.SetAnlage(anlage.Bemerkung, anlage.Dateipfad, false);
                }

                // SilentMode and the PDF format are set only here, after all attachments are
                // registered and right before SendMail.
                emailVersand.SilentMode = false;
                emailVersand.Versandformat = frmEmail.EMAIL_VERSANDFORMAT.PDF;
                emailVersand.SendMail();

                // Cleanup deletes path + ".rmc" for every attachment, whatever the channel type.
                // File.Delete does not throw when no such copy was written, as long as its folder
                // exists.
                if (encrypted)
                {
                    foreach (Anlage anlage in anlagenliste)
                        File.Delete(anlage.Dateipfad + ".rmc");

                    File.Delete(Path.GetTempPath() + "SelvoLio_Hinweis.txt");
                }
            }
        }

        /// <summary>
        /// Diese Methode versendet ein E-EGVP Dokument mit den übergebenen Parametern. Das Dokument wird dabei nicht direkt physikalisch oder elektronisch versendet,
        /// sondern ins Verzeichnis CLIENT_SIGNATUR kopiert (angelegter Ordner für das Dokumentensignieren im E-Brief Programm). Hier wird es nun für die Versendung als E-Dokument fertiggestellt.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="aktensachbearbeiter">Aktensachbearbeiter</param>
        /// <param name="betreff">Betreff</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="egvpEmpfaenger">Das egvp-Empfaenger Objekt</param>
        public void EGVP(string aktennummer, string aktenbezeichnung, string aktensachbearbeiter, string betreff, List<Selvolio.Central.EVersand.Anlage> anlagenliste, Empfaenger egvpEmpfaenger)
        {
            // Forwards with an empty gerichtskennzeichen, which ends up as an empty ToReference.
            EGVP(aktennummer, aktenbezeichnung, aktensachbearbeiter, betreff, string.Empty, anlagenliste, egvpEmpfaenger);
        }
        /// <summary>
        /// Diese Methode versendet ein E-EGVP Dokument mit den übergebenen Parametern. Das Dokument wird dabei nicht direkt physikalisch oder elektronisch versendet,
        /// sondern ins Verzeichnis CLIENT_SIGNATUR kopiert (angelegter Ordner für das Dokumentensignieren im E-Brief Programm). Hier wird es nun für die Versendung als E-Dokument fertiggestellt.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="aktenbezeichnung">Die Aktenbezeichnung</param>
        /// <param name="aktensachbearbeiter">Aktensachbearbeiter</param>
        /// <param name="betreff">Betreff</param>
        /// <param name="gerichtskennzeichen">Das Gerichtskennzeichen/ Registerzeichen</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="egvpEmpfaenger">Das egvp-Empfaenger Objekt</param>
        public void EGVP(string aktennummer, string aktenbezeichnung, string aktensachbearbeiter, string betreff, string gerichtskennzeichen, List<Selvolio.Central.EVersand.Anlage> anlagenliste, Empfaenger egvpEmpfaenger)
        {
            // The EGVP send reuses the EBrief type but targets the SIGNATURORDNER mailbox.
            // DeleteAttachments is true, and the recipient's BEAID serves as address, GKz and
            // ID_beA.
            string error = string.Empty;
            EBrief eBrief = new EBrief();
            eBrief.Aktennummer = aktennummer;
            eBrief.DeleteAttachments = true;
            eBrief.Sender = String.Format("<{0}>", MailAcounts.GetStandardMailAccount());
            // The recipient is written in mail-header form: Anzeigename "Gericht A" and BEAID
            // "X.1" give "\"Gericht A\" <X.1>".
            eBrief.Recipient = "\"" + egvpEmpfaenger.Anzeigename + "\" <" + egvpEmpfaenger.BEAID + ">";
            eBrief.GKz = egvpEmpfaenger.BEAID;
            eBrief.ID_beA = egvpEmpfaenger.BEAID;
            // Subfolder takes the aktensachbearbeiter value and ToReference takes
            // gerichtskennzeichen, both as given by the caller.
            eBrief.Subfolder = aktensachbearbeiter;
            eBrief.ToReference = gerichtskennzeichen;
            //EGVP
            if (betreff.Contains("<"))
            {
                // Placeholders in betreff are resolved before the subject is composed.
                using (XPlatzhalter xPlatzhalter = new XPlatzhalter())
                {
                    xPlatzhalter.xmodus = XPlatzhalter.XPLATZHALTER_BETRIEBSMODUS.RUNNING_BACKGROUND;
                    clsAkte akte = new clsAkte();
                    betreff = xPlatzhalter.ReplaceRubrumWDM(ref akte, aktennummer, betreff, string.Empty);
                    akte = null;
                }
            }

            // Unlike the E-Brief and e-mail paths, this always prefixes case number and case name
            // when both aktennummer and betreff are set, even if betreff already contains them.
            // For example, "123/24", "Kaufvertrag" and "Klage" give "123/24 - Kaufvertrag -
            // Klage". With an empty betreff, only "123/24 - Kaufvertrag" is used.
            if (!string.IsNullOrEmpty(aktennummer) && !string.IsNullOrEmpty(betreff))
                eBrief.Subject = aktennummer + " - " + aktenbezeichnung + " - " + betreff;
            else
                if (string.IsNullOrEmpty(aktennummer) && !string.IsNullOrEmpty(betreff))
                eBrief.Subject = betreff;
            else
                eBrief.Subject = aktennummer + " - " + aktenbezeichnung;

            // Each file is listed with its own path: Schriftsatz keeps its type, and anything else
            // becomes Anlage.
            foreach (Anlage anlage in anlagenliste)
                eBrief.DocumentList.Add(new Selvolio.beA.Export.Anlage(anlage.Dateipfad, anlage.Bemerkung, anlage.Typ == Anlage.AnlagenTyp.Schriftsatz ? Selvolio.beA.Export.Anlage.AnlagenTyp.Schriftsatz : Selvolio.beA.Export.Anlage.AnlagenTyp.Anlage));

            //HTML Body Nur da für EGVP
            eBrief.HTMLBody = "<HTML><BODY><p>Mit diesem E-Brief sind angeh&auml;ngte Signaturdateien an den EGVP-Client &uuml;bergeben worden.</p><p/><p/><p>Der E-Brief wurde nur zum Versand genutzt und enth&auml;lt selbst keinen eigenen Text.</p><p/><p/><p>Dieser E-Brief wurde automatisch erstellt.</p></BODY></HTML>";

            // Success only means the files reached the signature folder. Signing still has to be
            // done in the Postausgang, which the message tells the user.
            if (eBrief.SendToMailbox(Selvolio.beA.Export.EBrief.MailboxType.SIGNATURORDNER, out error))
                RARuntime.Instance.RAMsgBoxEx("Das Dokument wurde in den Signaturordner übertragen. Bitte im Postausgang signieren.", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
            else
                RARuntime.Instance.RAMsgBoxEx("Dokumente konnten nicht in den Signaturordner übertragen werden", "Hinweis", System.Windows.Forms.MessageBoxButtons.OK);
        }
        #endregion

        #region GoMailer
        /// <summary>
        /// Diese Methode versendet Dokumente via GoMailer.
        /// 
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        public void GoMailer(string aktennummer, int adressnummer, List<Anlage> anlagenliste)
        {
            // Defaults mandant to true, which writes TYPE=M into the control file.
            GoMailer(aktennummer, adressnummer, anlagenliste, true);
        }

        /// <summary>
        /// Diese Methode versendet Dokumente via GoMailer.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="mandant">Ob nach Mandant gefiltert werden soll.</param>
        public void GoMailer(string aktennummer, int adressnummer, List<Anlage> anlagenliste, bool mandant)
        {
            // Builds a key=value control file and runs the external mailer on it. The attachments
            // are added to the StringBuilder first, as File1, File2 and so on. The header lines
            // collected in headerValues are appended after them.
            List<string> headerValues = new List<string>();
            StringBuilder sb = new StringBuilder();

            // TYPE is "M" when mandant is true. Otherwise the line reads just "TYPE=".
            headerValues.Add(string.Format("{0}={1}", "TYPE", mandant ? "M" : ""));
            headerValues.Add(string.Format("{0}={1}", "CreateBodyFile", "1"));
            headerValues.Add(string.Format("{0}={1}", "ReferenceNumber", aktennummer));
            // PoolName is the lower-cased pool path, passed through RAAddBackSlash, with every
            // occurrence of the dat path (treated the same way) removed. A pool path that does not
            // contain the dat path therefore keeps its full text. The trailing second semicolon is
            // an empty statement.
            string poolName = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath.ToLower()).Replace(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath.ToLower()), ""); ;

            // When more than three characters remain, any leftover occurrence of the lower-cased
            // dat path, taken without RAAddBackSlash, is removed as well. An empty or shorter
            // result is kept as it is.
            if (!string.IsNullOrEmpty(poolName) && poolName.Length > 3)
                poolName = poolName.Replace(RARuntime.Instance.RAPlatz.sDatPath.ToLower(), ""); ;

            headerValues.Add(string.Format("{0}={1}", "PoolName", poolName));
            // Only the one adressnummer is allowed, written as decimal text: 4711 gives
            // "AllowedRMAddressNumbers=4711".
            headerValues.Add(string.Format("{0}={1}", "AllowedRMAddressNumbers", adressnummer.ToString()));

            // Numbering starts at 1 and follows the list order. Two files give the lines "File1="
            // plus the first path and "File2=" plus the second.
            int fileCount = 1;
            foreach (Anlage anlage in anlagenliste)
            {
                sb.AppendLine(string.Format("File{0}={1}", fileCount, anlage.Dateipfad));
                fileCount++;
            }

            // The control file lies in the dat path under go\exp and is named "!" plus a new GUID
            // in default format plus ".txt", so concurrent calls write distinct files. The folder
            // is not created here, and WriteAllText throws if it is missing.
            string inputFile = RARuntime.Instance.RAPlatz.sDatPath
                      .CombinePath("go\\exp")
                      .CombinePath(string.Format("!{0}.txt", Guid.NewGuid().ToString()));

            if (headerValues != null)
            {
                foreach (var headerValue in headerValues)
                {
                    sb.AppendLine(headerValue);
                }
            }

            // Encoding.Default depends on the runtime: it is the ANSI code page on .NET Framework,
            // and UTF-8 on .NET Core and later.
            File.WriteAllText(inputFile, sb.ToString(), Encoding.Default);
            // The control file path is quoted as the single argument, so spaces in the dat path
            // stay within it. WaitForExit blocks the caller until the mailer process has exited.
            using (var gpProcess = Process.Start(RARuntime.Instance.RAPlatz.sNETProgramDir.CombinePath("SELVOLIO.GoMailer.exe"), string.Format("\"{0}\"", inputFile)))
            {
                gpProcess.WaitForExit();
            }
        }
        #endregion

        #region OfficeApp
        /// <summary>
        /// Diese Methode versendet Dokumente via OfficeApp.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        public bool OfficeApp(string aktennummer, int adressnummer, List<Anlage> anlagenliste)
        {
            // A null list returns false and writes nothing. An empty list still produces an
            // archive holding only the manifest, and returns true.
            if (anlagenliste != null)
            {
                // One GUID in "N" format, upper-cased, names the manifest, the temporary archive
                // and the final file, with the extensions .xml, .zi_ and .ofa.
                Guid guid = Guid.NewGuid();

                string filename = guid.ToString("N").ToUpper();

                XmlWriterSettings xws = new XmlWriterSettings();
                xws.Indent = true;

                XmlWriter xw = XmlWriter.Create(Path.Combine(Path.GetTempPath(), filename + ".xml"), xws);
                xw.WriteStartDocument();
                xw.WriteStartElement("files");
                foreach (Anlage anlage in anlagenliste)
                {
                    xw.WriteStartElement("file");
                    xw.WriteAttributeString("case", aktennummer);
                    xw.WriteString(Path.GetFileName(anlage.Dateipfad));
                    xw.WriteEndElement();
                }
                xw.WriteEndDocument();
                // The writer has to be closed here, because the archive step below opens the same
                // XML file to read it.
                xw.Close();

                string zi_File = Path.Combine(Path.GetTempPath(), filename + ".zi_");

                // FileMode.CreateNew throws if a file of that name already exists, instead of
                // overwriting it.
                using (FileStream zipToOpen = new FileStream(zi_File, FileMode.CreateNew))
                {
                    using (System.IO.Compression.ZipArchive archive = new System.IO.Compression.ZipArchive(zipToOpen, System.IO.Compression.ZipArchiveMode.Create))
                    {
                        // All entries sit at the archive root: the manifest under its own name,
                        // and each attachment under its file name only. This matches the names
                        // written into the manifest.
                        archive.CreateEntryFromFile(Path.Combine(Path.GetTempPath(), filename + ".xml"), filename + ".xml");

                        foreach (Anlage anlage in anlagenliste)
                            archive.CreateEntryFromFile(anlage.Dateipfad, Path.GetFileName(anlage.Dateipfad));
                    }
                }

                // The manifest is deleted once it is inside the archive; the attachments
                // themselves are not touched.
                File.Delete(Path.Combine(Path.GetTempPath(), filename + ".xml"));

                string outboxPath = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "OfficeApp\\Outbox");

                // The outbox folder below the dat path is created on first use.
                if (!Directory.Exists(outboxPath))
                {
                    Directory.CreateDirectory(outboxPath);
                }

                // Because the archive is built under the .zi_ name in the temp folder and only
                // moved at the end, the outbox receives it complete and closed, already renamed to
                // .ofa.
                File.Move(zi_File, Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, outboxPath, filename + ".ofa"));

                return true;
            }

            return false;
        }
        #endregion

        #region E-Mandantenakte
        /// <summary>
        /// Diese Methode versendet Dokumente via Mandantenakte.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        public Dictionary<Anlage, string> EMandantenAkte(string aktennummer, int adressnummer, List<Anlage> anlagenliste)
        {
            // Forwards with no adressat, so no Beteiligtenkuerzel and no AbsenderEmpfaenger are
            // set on the DMS records.
            return EMandantenAkte(aktennummer, adressnummer, anlagenliste, null);
        }
        /// <summary>
        /// Diese Methode versendet Dokumente via Mandantenakte.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        public Dictionary<Anlage, string> EMandantenAkte(string aktennummer, int adressnummer, List<Anlage> anlagenliste, Adressat adressat)
        {
            // Stores each file as an outgoing DMS document and uploads it to the portal under
            // adressnummer. The result maps every processed attachment to an empty string on
            // success, or to the exception message on failure. A failure affects only that file,
            // and the loop goes on. A null list returns null rather than an empty dictionary.
            Dictionary<Anlage, string> fileErrorStatus = new Dictionary<Anlage, string>();

            if (anlagenliste != null)
            {
                DMSDocument firstDocument = null;
                RmoOnlineMandantenportalClient client = new RmoOnlineMandantenportalClient();

                // Sorting by Typ groups the attachments by type. OrderBy is stable, so within one
                // type the caller's order is kept. Which type comes first follows the numeric
                // values of AnlagenTyp.
                var anlagenlisteSorted = anlagenliste.OrderBy(x => x.Typ);

                foreach (Anlage anlage in anlagenlisteSorted)
                {
                    try
                    {
                        // The file is read before any DMS record is created, so an unreadable file
                        // fails without a record being saved for it.
                        string base64Data = Convert.ToBase64String(File.ReadAllBytes(anlage.Dateipfad));

                        // The first Schriftsatz becomes the main document. Any non-Schriftsatz
                        // that comes after a main document exists is attached to it. Everything
                        // else becomes a standalone document: a later Schriftsatz, or a
                        // non-Schriftsatz before any Schriftsatz. With the sorted order
                        // Schriftsatz A, Schriftsatz C, Anlage B, A is the main document, C stands
                        // alone and B is attached to A.
                        if (firstDocument == null && anlage.Typ == Anlage.AnlagenTyp.Schriftsatz)
                        {
                            firstDocument = new DMSDocument();
                            firstDocument.DKSVonAnObject.TheRichtung = new galvolin.bu.dms.Data.CDKSRichtung(galvolin.bu.dms.EingangAusgangModi.Ausgang);
                            firstDocument.DKSVonAnObject.TheWeg = new galvolin.bu.dms.Data.CDKSWeg(galvolin.bu.dms.TEnumDKSWeg.EmailMandantenportal);

                            if (adressat != null)
                            {
                                if (!string.IsNullOrEmpty(adressat.Beteiligtenkuerzel))
                                    firstDocument.DKSVonAnObject.TheKuerzel = new galvolin.bu.dms.Data.CDKSKuerzel(adressat.Beteiligtenkuerzel);

                                firstDocument.AbsenderEmpfaenger = adressat.Anzeigename;
                            }

                            firstDocument.Aktennummer = aktennummer;
                            firstDocument.Bemerkung = anlage.Bemerkung;
                            firstDocument.Quelle = galvolin.bu.dms.Data.DMSDocument.EnumQuelle.Eversand;
                            firstDocument.Dateiname = anlage.Dateipfad;
                            firstDocument.Save();

                            // The upload happens only after Save, and uses the saved record's
                            // RecordGuid as the portal document id.
                            Document doc = new Document(firstDocument.RecordGuid.ToString(), aktennummer, Path.GetFileName(anlage.Dateipfad), base64Data);

                            client.AddCustomerClientDocument(adressnummer.ToString(), doc);
                        }
                        else if (firstDocument != null && anlage.Typ != Anlage.AnlagenTyp.Schriftsatz)
                        {
                            // The file is added as an attachment of the main DMS record, and that
                            // record is saved again.
                            firstDocument.AddAttachment(anlage.Dateipfad, anlage.Bemerkung);
                            firstDocument.Save();

                            // The portal entry gets a fresh GUID of its own and refers to the main
                            // document by its RecordGuid and Bemerkung.
                            Document doc = new Document(Guid.NewGuid().ToString(), aktennummer, Path.GetFileName(anlage.Dateipfad), base64Data, firstDocument.RecordGuid.ToString(), firstDocument.Bemerkung);

                            client.AddCustomerClientDocument(adressnummer.ToString(), doc);
                        }
                        else
                        {
                            // Standalone documents are set up the same way as the main document
                            // but are not kept in firstDocument, so later attachments never join
                            // them.
                            DMSDocument document = new DMSDocument();
                            document.DKSVonAnObject.TheRichtung = new galvolin.bu.dms.Data.CDKSRichtung(galvolin.bu.dms.EingangAusgangModi.Ausgang);
                            document.DKSVonAnObject.TheWeg = new galvolin.bu.dms.Data.CDKSWeg(galvolin.bu.dms.TEnumDKSWeg.EmailMandantenportal);

                            if (adressat != null)
                            {
                                if (!string.IsNullOrEmpty(adressat.Beteiligtenkuerzel))
                                    document.DKSVonAnObject.TheKuerzel = new galvolin.bu.dms.Data.CDKSKuerzel(adressat.Beteiligtenkuerzel);

                                document.AbsenderEmpfaenger = adressat.Anzeigename;
                            }

                            document.Aktennummer = aktennummer;
                            document.Bemerkung = anlage.Bemerkung;
                            document.Quelle = galvolin.bu.dms.Data.DMSDocument.EnumQuelle.Eversand;
                            document.Dateiname = anlage.Dateipfad;
                            document.Save();

                            Document doc = new Document(document.RecordGuid.ToString(), aktennummer, Path.GetFileName(anlage.Dateipfad), base64Data);

                            client.AddCustomerClientDocument(adressnummer.ToString(), doc);
                        }

                        // Recorded only after the upload call returned without an exception.
                        fileErrorStatus.Add(anlage,string.Empty);
                    }
                    catch (Exception ex)
                    {
                        // Any exception from reading, saving or uploading is recorded here as its
                        // message. A DMS record saved before a failing upload stays in the DMS.
                        fileErrorStatus.Add(anlage, ex.Message);
                    }
                }

                return fileErrorStatus;
            }
            return null;
        }

        /// <summary>
        /// Diese Methode versendet Dokumente via WebAkte.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="anzeigename">Der Anzeigename</param>
        /// <param name="betreff">Der Betreff</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        public bool WebAkte(string aktennummer, string anzeigename, string betreff, List<Anlage> anlagenliste)
        {
            // Lets the user file the attachments as DMS documents through the save dialog, then
            // sends the documents the dialog reports as added to the WebAkte. The handler is
            // attached before the dialog is shown, so every added document reaches
            // dmsDocumentList.
            DMSDocumentSaveDialog docSaveDialog = new DMSDocumentSaveDialog();
            docSaveDialog.DMSDocumentAdded += DmsSaveDialog_DMSDocumentAdded;

            // Initial-Document muss daher eine Aktennummer etc. bekommen
            DMSDocument initDocument = new DMSDocument();

            // Replaced on every call, so documents from an earlier call are not sent again. It
            // must exist before ShowDialog raises DMSDocumentAdded.
            dmsDocumentList = new DMSDocumentList();
            // The pre-filled record is marked GesendetAn_beA and outgoing by EmailMandantenportal.
            // anzeigename, aktennummer and betreff fill its AbsenderEmpfaenger, Aktennummer and
            // Bemerkung.
            initDocument.GesendetAn_beA = true;

            initDocument.DKSVonAnObject.TheRichtung = new galvolin.bu.dms.Data.CDKSRichtung(galvolin.bu.dms.EingangAusgangModi.Ausgang);
            initDocument.DKSVonAnObject.TheWeg = new galvolin.bu.dms.Data.CDKSWeg(galvolin.bu.dms.TEnumDKSWeg.EmailMandantenportal);

            initDocument.AbsenderEmpfaenger = anzeigename;
            initDocument.Aktennummer = aktennummer;
            initDocument.Bemerkung = betreff;
            initDocument.Quelle = DMSDocument.EnumQuelle.Eversand;

            // The main file is the first Schriftsatz; if there is none, the first Anlage is taken.
            if (anlagenliste.Where(x => x.Typ == Anlage.AnlagenTyp.Schriftsatz).Count() > 0)
            {
                initDocument.Dateiname = anlagenliste.Where(x => x.Typ == Anlage.AnlagenTyp.Schriftsatz).FirstOrDefault().Dateipfad;
            }
            else
            {
                initDocument.Dateiname = anlagenliste.Where(x => x.Typ == Anlage.AnlagenTyp.Anlage).FirstOrDefault().Dateipfad;
            }

            foreach (Anlage Anlage in anlagenliste)
            {
                // Every other file becomes an attachment. The comparison ignores case and
                // backslashes, so "C:\Akte\Brief.pdf" matches "c:\akte\brief.PDF" and the main
                // file is not attached twice. A repeated entry of the main file's path is skipped
                // as well.
                if (initDocument.Dateiname.ToLower().Replace("\\", "") != Anlage.Dateipfad.ToLower().Replace("\\", ""))
                {
                    DMSDocument.Attachment attachment = new DMSDocument.Attachment();
                    attachment.FileName = Anlage.Dateipfad;
                    initDocument.Attachments.Add(attachment);
                }
            }

            // Only an OK result sends anything. Cancelling returns false, and dmsDocumentList is
            // not read.
            if (docSaveDialog.ShowDialog(initDocument) == System.Windows.Forms.DialogResult.OK)
            {
                WebAkteDocument doc = new WebAkteDocument();
                WebAkteFileCollection fileCollection = new WebAkteFileCollection();
                // The WebAkte document gets an archive copy, is bound to the case through set_Akte
                // with false and aktennummer, and shows its own save dialog.
                doc.CreateArchivCopy = true;
                doc.Akte.set_Akte(false, aktennummer);
                doc.ShowSaveDialog = true;

                // Each DMS document added during the dialog becomes one WebAkte file with its file
                // name, its Bemerkung as caption and its RecordID.
                foreach (DMSDocumentFields dmsFile in dmsDocumentList)
                {
                    WebAkteFile waFile = new WebAkteFile();
                    waFile.FileName = dmsFile.Dateiname;
                    waFile.Caption = dmsFile.Bemerkung;
                    waFile.DMSDocumentRecordID = dmsFile.RecordID;
                    fileCollection.Add(waFile);
                }

                // The method returns whatever WebAkteDocument.Send returns. If the dialog added no
                // documents, an empty collection is passed to it.
                return doc.Send(fileCollection);
            }
            return false;
        }

        void DmsSaveDialog_DMSDocumentAdded(object sender, galvolin.bu.dms.Data.DMSDocumentEventArgs e)
        {
            // Called by the save dialog for each added document. This relies on WebAkte having
            // created dmsDocumentList before showing the dialog.
            dmsDocumentList.Add(e.Document);
        }
        #endregion

        #region OmaApp
        /// <summary>
        /// Diese Methode versendet Dokumente via OmaApp...ist noch nicht fertig umgesetzt.
        /// </summary>
        /// <param name="aktennummer">Die Aktennummer</param>
        /// <param name="adressnummer">Adressnummer</param>
        /// <param name="anlagenliste">Eine Liste mit den Anlagen. 1. Index ist Dateipfad, 2. Index ist Bemerkung</param>
        /// <param name="betreff">Der Betreff</param>
        /// <param name="body">Der Body</param>
        public bool OmaApp(string aktennummer, int adressnummer, List<Anlage> anlagenliste, string betreff, string body)
        {
            return false;
        }
        #endregion
    }
}
