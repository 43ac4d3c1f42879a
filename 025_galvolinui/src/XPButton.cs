/*
 * Extends the WinForms Button so that a predefined button type drives its caption, picture and
 * tooltip, and a display style drives its fixed height and how it is painted. Setting
 * StandardButtonType looks up the caption, bitmap and tooltip in the static tables. The Style
 * setter picks a fixed height in iButtonSize, and OnSizeChanged enforces that height on every
 * resize, widens AutoSize buttons to fit their text and rescales the default picture. Each
 * constructor applies the style through InitCtrl before it assigns the type, so the type setter
 * scales its image against the height the style already fixed. OnPaint draws its own borders and
 * focus frame in flat mode and does a full custom layout for the toolbar styles.
 */
using System;
using talrevik.central;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace galvolin.ui
{
    /// <summary>
    /// Button subclass whose Text, Image and BackgroundImage accept free values only while
    /// StandardButtonType is User; for every other type, the caption and picture come from the
    /// lookup methods below.
    /// </summary>
    [ToolboxBitmap(typeof(UIGlobalVars), "galvolin.ui.Resources.XPButton.bmp"), Description("SELVOLIO NET Button")]
    public class XPButton : Button
    {
        /// <summary>
        /// Hier wird die Breite des 'Drop-Down'-Bereiches der Knopfe eingestellt
        /// </summary>
        private const int DOPDOWN_WIDTH = 14;
        /// <summary>
        /// Raised from OnMouseDown only for a left press in the ToolbarMenue or ButtonMitMenue
        /// style, and only when the pointer is in the drop-down strip at the right edge.
        /// base.OnMouseDown still runs afterwards, so the ordinary click processing of the button
        /// continues as well.
        /// </summary>
        public event MeasureDropDownClick DropDownClick;
        /// <summary>
        /// Has the same signature as EventHandler, so any EventHandler-shaped method can subscribe.
        /// </summary>
        public delegate void MeasureDropDownClick(object sender, EventArgs e);
        /// <summary>
        /// The values count up from User = 0 in declaration order, so inserting a member before
        /// Verarbeiten (68) shifts every number after it. The alias names at the end share the
        /// value of an earlier member and cannot be told apart from it at run time, and a switch
        /// cannot carry cases for both a member and its alias.
        /// </summary>
        public enum BtnStdType
        {
            User,
            Okay,
            Abbruch,
            Hilfe,
            Suchen,
            Drucken,
            Info,
            Go,
            Clipboard,
            Einstellungen,
            Pfeil_links,
            Pfeil_rechts,
            Diskette,
            Brief,
            Excel,
            Loeschen,
            Papierkorb,
            KolliPruefung,
            Aktualisieren,
            Neu,
            Bearbeiten,
            DruckerGruen,
            EloAkte,
            Protokoll,
            Undo,
            Oeffnen,
            DisketteGruen,
            PreView,
            PfeilGruen_links,
            PfeilGruen_rechts,
            KalenderWoche,
            KalenderMonat,
            WVEinlesen,
            KalenderHinzu,
            PfeilStop_links,
            PfeilStop_rechts,
            KalenderKanzlei,
            Kalender,
            DreiPunkte,
            Extras,
            TagWeiter,
            TagZurueck,
            Einblenden,
            Ausblenden,
            WordOK,
            TVOK,
            Telefonsupport,
            PfeilOben,
            PfeilUnten,
            ELO_Icone,
            ERV_Info,
            Briefdatei,
            Suche2,
            Kurzfilm,
            SMS,
            Hauptmenue,
            EmailGruen,
            OOWriter,
            OOWriterOk,
            OOCalc,
            OOCalcOk,
            AnCloud,
            EVersand,
            SendenAnApp,
            EntwurfLaden,
            EntwurfDrucken,
            EntwurfSpeichern,
            Anlagen,
            Verarbeiten,
            /// <summary>
            /// The explicit values restart the count here, so EBrief is 70 and Touch is 110,
            /// whatever is inserted above them.
            /// </summary>
            EBrief = 70,
            Touch = 110,
            /// <summary>
            /// The main-menu types run from 1001 up to HMZV = 1023, and Standard follows at 1024.
            /// None of them has a case in the caption, bitmap or tooltip lookups, so they get the
            /// fallback text, no picture and no tooltip.
            /// </summary>
            HMAKTEN = 1001,
            HMEAKTE,
            HMADRESSEN,
            HMAKTENKONTO,
            HMDIENSTPROGRAMME,
            HMFIBU1,
            HMFIBU2,
            HMGEBUEHREN,
            HMINSO,
            HMKTV,
            HMWORD,
            HMNOTARIAT,
            HMOP,
            HMONLINE,
            HMZAHLUNGSVERKEHR,
            HMANWALT,
            HMANWALTSAP,
            HMDIKTAT,
            HMTERMINE,
            HMVERFAHREN,
            HMNACHRICHTEN,
            HMBERECHNUNGEN,
            HMZV,
            Standard,
            /// <summary>
            /// Each alias below equals the member named on its right, so for example a button typed
            /// btnUserdefined behaves exactly like User in every lookup and property.
            /// </summary>
            btnUserdefined = User,
            STD_BTN_CHECK = Okay,
            msogrcoloStart = Go,
            msogrcoloAbbrechen = Abbruch,
            msogrcoloDrucken = Drucken,
            // Names the DMS (004) sets the type under: no standard picture, start, search.
            Keiner = User,
            btnGeneric = User,
            Start = Go,
            STM_SEARCH = Suchen
        }
        /// <summary>
        /// The Style setter maps these to a fixed height: Gross3D and Standard 41, Flat 36, Toolbar
        /// and ToolbarMenue 24, VarSizeStandard 0, which means no enforced height, and 25 for every
        /// other style.
        /// </summary>
        public enum BtnStyle
        {
            Klein3D,
            Gross3D,
            Standard,
            Flat,
            Toolbar,
            ToolbarMenue,
            Standard_klein,
            VarSize3D,
            VarSizeStandard,
            ComboBoxButton,
            ButtonMitMenue,
            HauptmenueButton,
        }

        /// <summary>
        /// Shortcut with the text flag on and an empty fallback, so types without a case of their
        /// own yield "" instead of a caller's text.
        /// </summary>
        internal static string GetDefaultCaption(BtnStdType ButtonType)
        {
            return GetDefaultCaption(ButtonType, "", true);
        }

        /// <summary>
        /// When bStandardButtonMitText is false, the result is "" for every type. Otherwise an
        /// ampersand marks the access key, so "S&amp;uchen" shows "Suchen" with Alt+U. Types
        /// without a case, such as Einstellungen or any HM value, return sText unchanged. For
        /// example, the Text setter on an Einstellungen button keeps the text the caller assigned.
        /// </summary>
        internal static string GetDefaultCaption(BtnStdType ButtonType, string sText, bool bStandardButtonMitText)
        {
            if (!bStandardButtonMitText)
                return "";
            switch (ButtonType)
            {
                case BtnStdType.Okay: return "OK";
                case BtnStdType.Abbruch: return "Abbruch";
                case BtnStdType.Hilfe: return "Hilfe";
                case BtnStdType.Suchen: return "S&uchen";
                case BtnStdType.Drucken: return "&Drucken";
                case BtnStdType.Info: return "&Info";
                case BtnStdType.Go: return "&Start";
                case BtnStdType.Clipboard: return "&Clipboard";
                case BtnStdType.Pfeil_links: return "&Zurück";
                case BtnStdType.Pfeil_rechts: return "&Weiter";
                case BtnStdType.Diskette: return "S&peichern";
                case BtnStdType.Brief: return "S&enden";
                case BtnStdType.Excel: return "E&xport";
                case BtnStdType.Loeschen: return "&Löschen";
                case BtnStdType.Neu: return "&Neu";
                case BtnStdType.Bearbeiten: return "&Bearbeiten";
                case BtnStdType.DruckerGruen: return "OK";
                case BtnStdType.Oeffnen: return "Ö&ffnen";
                case BtnStdType.PreView: return "&Vorschau";
                case BtnStdType.DreiPunkte: return "...";
                case BtnStdType.Extras: return "Extr&as";
                case BtnStdType.Einblenden: return "Einblenden";
                case BtnStdType.Ausblenden: return "Ausblenden";
                case BtnStdType.WordOK: return "&MS Word";
                case BtnStdType.TVOK: return "&KTV";
                case BtnStdType.Briefdatei: return "Briefdatei";
                case BtnStdType.Suche2: return "Suchen";
                case BtnStdType.Kurzfilm: return "Kurzfilm";
                case BtnStdType.SMS: return "SMS";
                case BtnStdType.Hauptmenue: return "Hauptmenü";
                case BtnStdType.EmailGruen: return "OK";
                case BtnStdType.OOWriter: return "Writer";
                case BtnStdType.OOWriterOk: return "Writer";
                case BtnStdType.OOCalc: return "Clac";
                case BtnStdType.OOCalcOk: return "Clac";
                // This caption and its tooltip come from UIGlobalVars instead of a literal, so
                // they change with whatever that class holds.
                case BtnStdType.AnCloud: return UIGlobalVars.AN_CLOUD;
                case BtnStdType.EVersand: return "E-Versand";
                // Every occurrence of "rie" in the assembly title gets an ampersand in front of
                // it, so with a single occurrence its r becomes the access key.
                case BtnStdType.EBrief: return Assemblies.E_Brief.Title.Replace("rie", "&rie");
                case BtnStdType.Touch: return "Touch";
                case BtnStdType.User: return "";
                default: return sText;
            }
        }

        /// <summary>
        /// Returns a new Bitmap each call, or null. A file at the theme path for the type takes
        /// priority; only when none exists is a picture loaded from the resources embedded in
        /// UIGlobalVars.mAssembly. Types without a case, including User, Go, DreiPunkte, Standard
        /// and every HM value, return null. Any exception while loading is logged together with the
        /// type name, and null is returned.
        /// </summary>
        internal static Bitmap GetDefaultBitmap(BtnStdType ButtonType)
        {
            Bitmap bitmap = null;
            try
            {
                // File.Exists returns false for a null or empty path, so a type without a theme
                // file simply falls through to the embedded resources.
                string path = Themes.GetDefaultBitmapPath(ButtonType);
                if (System.IO.File.Exists(path))
                {
                    // A Bitmap built from a file path keeps that file locked until the bitmap is
                    // disposed.
                    bitmap = new Bitmap(path);
                    return bitmap;
                }

                switch (ButtonType)
                {
                    case XPButton.BtnStdType.User:
                        break;
                    case XPButton.BtnStdType.Okay:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.check.png")); break;
                    case XPButton.BtnStdType.Abbruch:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.close.png")); break;
                    case XPButton.BtnStdType.Hilfe:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.hilfe.png")); break;
                    case XPButton.BtnStdType.Suchen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.suchen_32x32.png")); break;
                    case XPButton.BtnStdType.Drucken:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.drucken.png")); break;
                    case XPButton.BtnStdType.Info:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.info.png")); break;
                    case XPButton.BtnStdType.Clipboard:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.zwischenablage-kopieren.png")); break;
                    case XPButton.BtnStdType.Einstellungen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Werkzeug_32x32.png")); break;
                    case XPButton.BtnStdType.Pfeil_links:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.zuruck.png")); break;
                    case XPButton.BtnStdType.Pfeil_rechts:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.weiter.png")); break;
                    case XPButton.BtnStdType.Diskette:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.speichern.png")); break;
                    case XPButton.BtnStdType.Brief:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.email.png")); break;
                    case XPButton.BtnStdType.Excel:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.excel.png")); break;
                    case XPButton.BtnStdType.Loeschen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.loeschen_32x32.png")); break;
                    case XPButton.BtnStdType.Papierkorb:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Papierkorb_2_32x32.png")); break;
                    case XPButton.BtnStdType.KolliPruefung:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Kolliserver32x32.png")); break;
                    case XPButton.BtnStdType.Aktualisieren:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.aktualisieren_32x32.png")); break;
                    case XPButton.BtnStdType.Neu:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.neu_32x32.png")); break;
                    case XPButton.BtnStdType.Bearbeiten:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.bearbeiten_32x32.png")); break;
                    case XPButton.BtnStdType.DruckerGruen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Drucker_mit_haken_2_32x32.png")); break;
                    case XPButton.BtnStdType.EloAkte:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.e-akte.png")); break;
                    case XPButton.BtnStdType.Protokoll:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Protokoll_32x32.png")); break;
                    case XPButton.BtnStdType.Undo:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.undo_2_32x32.png")); break;
                    case XPButton.BtnStdType.Oeffnen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.oeffnen_2_32x32.png")); break;
                    case XPButton.BtnStdType.DisketteGruen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.diskette_g_32x32.png")); break;
                    case XPButton.BtnStdType.PreView:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Preview_32x32.png")); break;
                    case XPButton.BtnStdType.PfeilGruen_links:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.pfeil_gruen_links_32x32.png")); break;
                    case XPButton.BtnStdType.PfeilGruen_rechts:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.pfeil_gruen_rechts_32x32.png")); break;
                    case XPButton.BtnStdType.KalenderWoche:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Kalenderwoche_32x32.png")); break;
                    case XPButton.BtnStdType.KalenderMonat:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Kalendermonat_32x32.png")); break;
                    case XPButton.BtnStdType.WVEinlesen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.wveinlesen_32x32.png")); break;
                    case XPButton.BtnStdType.KalenderHinzu:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Kalender_hinzu_32x32.png")); break;
                    case XPButton.BtnStdType.PfeilStop_links:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.pfeil_stop_links_32x32.png")); break;
                    case XPButton.BtnStdType.PfeilStop_rechts:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.pfeil_stop_rechts_32x32.png")); break;
                    case XPButton.BtnStdType.KalenderKanzlei:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Kalenderkanzlei_32x32.png")); break;
                    case XPButton.BtnStdType.Kalender:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Kalender_32x32.png")); break;
                    case XPButton.BtnStdType.Extras:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.extra_32x32.png")); break;
                    case XPButton.BtnStdType.TagWeiter:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.tag_vor_32x32.png")); break;
                    case XPButton.BtnStdType.TagZurueck:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.tag_zurueck_32x32.png")); break;
                    case XPButton.BtnStdType.Einblenden:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.einblenden_32x32.png")); break;
                    case XPButton.BtnStdType.Ausblenden:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.ausblenden_32x32.png")); break;
                    case XPButton.BtnStdType.WordOK:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.word-ok_2_32x32.png")); break;
                    case XPButton.BtnStdType.TVOK:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.tvok_2_32x32.png")); break;
                    case XPButton.BtnStdType.Telefonsupport:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Telefonsupport_32x32.png")); break;
                    case XPButton.BtnStdType.PfeilOben:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.pfeil_oben_32x32.png")); break;
                    case XPButton.BtnStdType.PfeilUnten:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.pfeil_unten_32x32.png")); break;
                    case XPButton.BtnStdType.ELO_Icone:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.ELO_icon_32x32.png")); break;
                    case XPButton.BtnStdType.ERV_Info:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.ERVinfo_32x32.png")); break;
                    case XPButton.BtnStdType.Briefdatei:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.briefdatei_32x32.png")); break;
                    case XPButton.BtnStdType.Suche2:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.suchen-b_32x32.png")); break;
                    case XPButton.BtnStdType.Kurzfilm:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.Tutorial_32x32.png")); break;
                    case XPButton.BtnStdType.SMS:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.sms_32x32.png")); break;
                    case XPButton.BtnStdType.Hauptmenue:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.selvolio20.png")); break;
                    case XPButton.BtnStdType.EmailGruen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.e-mail-gruen_32x32.png")); break;
                    case XPButton.BtnStdType.OOWriter:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.oo-write_32x32.png")); break;
                    case XPButton.BtnStdType.OOWriterOk:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.oo-write_mit_haken_32x32.png")); break;
                    case XPButton.BtnStdType.OOCalc:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.oo-calc_32x32.png")); break;
                    case XPButton.BtnStdType.OOCalcOk:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.oo-calc_mit_haken_32x32.png")); break;
                    case XPButton.BtnStdType.AnCloud:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.RAM-Go_32x32.png")); break;
                    case XPButton.BtnStdType.EBrief:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.e-brief.png")); break;
                    case XPButton.BtnStdType.EVersand:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.eVersand.png")); break;
                    case XPButton.BtnStdType.SendenAnApp:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.rm-send.png")); break;
                    case XPButton.BtnStdType.EntwurfLaden:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.entwurf-laden.png")); break;
                    case XPButton.BtnStdType.EntwurfDrucken:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.entwurf-speichern-drucken.png")); break;
                    case XPButton.BtnStdType.EntwurfSpeichern:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.entwurf-speichern.png")); break;
                    case XPButton.BtnStdType.Anlagen:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.anlagen.png")); break;
                    case XPButton.BtnStdType.Verarbeiten:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico._07_2022.verarbeiten.png")); break;
                    case XPButton.BtnStdType.Touch:
                        bitmap = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.ico.touch_32x32.png")); break;
                    // No embedded picture for these types; bitmap stays null and the caller leaves
                    // the button without a default image.
                    default:
                        break;
                }
            }
            catch (Exception e)
            {
                Logger.Append("ex ButtonType == " + ButtonType.ToString()); Logger.AppendEx(e);
            }
            return bitmap;
        }
        /// <summary>
        /// Types without a case return "". The StandardButtonType setter then falls back to the
        /// caption without its ampersand; for example, Neu gets the tooltip "Neu", while Okay gets
        /// its own entry from this table.
        /// </summary>
        internal static string GetToolTip(BtnStdType btnType)
        {
            switch (btnType)
            {
                case BtnStdType.Abbruch: return "Abbruch + Schließen";
                case BtnStdType.Okay: return "OK + Schließen";
                case BtnStdType.Diskette: return "Speichern";
                case BtnStdType.DisketteGruen: return "OK + Speichern";
                case BtnStdType.Clipboard: return "In die Zwischenablage kopieren";
                case BtnStdType.Excel: return "Nach Excel exportieren";
                case BtnStdType.PfeilGruen_rechts: return "OK + Weiter";
                case BtnStdType.Info: return "Infodesk";
                case BtnStdType.EmailGruen: return "Email + OK + Schließen";
                case BtnStdType.DruckerGruen: return "Drucken + OK + Schließen";
                case BtnStdType.Suche2: return "Suchen";
                case BtnStdType.Kurzfilm: return "Tutorial";
                case BtnStdType.Hilfe: return "Hilfe";
                case BtnStdType.EVersand: return "E-Versand";
                case BtnStdType.AnCloud: return UIGlobalVars.AN_CLOUD_TOOLTIP;

                default: return "";
            }
        }

        /// <summary>
        /// Height in pixels that OnSizeChanged and the Style setter force on the control. For
        /// buttons without text, the width is forced to the same value as well, which makes them
        /// square. 0 switches the enforcement off.
        /// </summary>
        private int iButtonSize = 25;
        /// <summary>
        /// User is the only type for which Text, Image and BackgroundImage take the values callers
        /// assign.
        /// </summary>
        private BtnStdType eStdType = BtnStdType.User;
        private BtnStyle eStyle = BtnStyle.Klein3D;
        /// <summary>
        /// 1 while the pointer is over the control, otherwise 0; only the toolbar painting reads
        /// it, to draw the hover frame.
        /// </summary>
        private int iMouseEnter = 0;
        /// <summary>
        /// Set to true only for the duration of an internal assignment, so that the default picture
        /// can pass the Image setter, which otherwise rejects images for non-User types.
        /// </summary>
        private bool bInternalImage = false;
        /// <summary>
        /// Backs the AutoSize override, so the base Button never sees true. The width growth for
        /// AutoSize buttons is done by OnSizeChanged and SetBtnSize instead.
        /// </summary>
        private bool bAutoSize = false;
        private bool bStandardButtonMitText = true;
        /// <summary>
        /// Holds the scaled default picture. OnSizeChanged also checks it to decide whether room
        /// for an image must be added to the width.
        /// </summary>
        private Bitmap _image = null;
        /// <summary>
        /// Only the tooltip constructor fills this; without it SetToolTip does nothing.
        /// </summary>
        private ToolTip _tooltipprovider = null;
        /// <summary>
        /// Per-side line widths for the flat border painting; InitCtrl starts them at 1 on each
        /// side.
        /// </summary>
        private Padding _border_widths;
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Designer constructor: it always prevents auto-scaling and keeps the Klein3D style, so
        /// the height is 25. Only this constructor turns on optimized double buffering.
        /// </summary>
        public XPButton()
        {
            InitializeComponent();
            InitCtrl(true);
            this.Font = UIGlobalVars.fontButton;
            SetStyle(ControlStyles.OptimizedDoubleBuffer, true);
        }

        /// <summary>
        /// The style is stored before InitCtrl, because InitCtrl applies it through the Style
        /// setter and so fixes the height the type's picture is later scaled to.
        /// </summary>
        public XPButton(BtnStyle CreationStyle, BtnStdType CreationStandardButtonType, bool prevent_scaling = true)
        {
            InitializeComponent();
            eStyle = CreationStyle;
            InitCtrl(prevent_scaling);

            // Every type except Okay and Abbruch grows to fit its caption. AutoSize is set before
            // the type so that the type setter sees it and widens the button once a picture is
            // found.
            if (CreationStandardButtonType != BtnStdType.Okay && CreationStandardButtonType != BtnStdType.Abbruch)
            {
                this.AutoSize = true;
            }
            StandardButtonType = CreationStandardButtonType;
            this.Font = UIGlobalVars.fontButton;
        }

        /// <summary>
        /// Same sequence as the constructor above, plus a Click subscription and the visual-style
        /// back colour.
        /// </summary>
        public XPButton(BtnStyle CreationStyle, BtnStdType CreationStandardButtonType,
            EventHandler ClickEventHandler, bool prevent_scaling = true)
        {
            InitializeComponent();
            eStyle = CreationStyle;
            InitCtrl(prevent_scaling);

            if (CreationStandardButtonType != BtnStdType.Okay && CreationStandardButtonType != BtnStdType.Abbruch)
            {
                this.AutoSize = true;
            }
            StandardButtonType = CreationStandardButtonType;
            this.Font = UIGlobalVars.fontButton;
            this.Click += new EventHandler(ClickEventHandler);
            this.UseVisualStyleBackColor = true;
        }

        /// <summary>
        /// The tooltip provider is stored before the type is assigned; the type setter calls
        /// SetToolTip, which does nothing without a provider. A null click handler is allowed here
        /// and is simply not subscribed.
        /// </summary>
        public XPButton(ToolTip ToolTipProvider, BtnStyle CreationStyle, BtnStdType CreationStandardButtonType,
            EventHandler ClickEventHandler, bool prevent_scaling = true)
        {
            InitializeComponent();
            _tooltipprovider = ToolTipProvider;
            eStyle = CreationStyle;
            InitCtrl(prevent_scaling);

            if (CreationStandardButtonType != BtnStdType.Okay && CreationStandardButtonType != BtnStdType.Abbruch)
            {
                this.AutoSize = true;
            }
            StandardButtonType = CreationStandardButtonType;
            this.Font = UIGlobalVars.fontButton;
            if (ClickEventHandler != null)
                this.Click += ClickEventHandler;
            this.UseVisualStyleBackColor = true;
        }

        /// <summary>
        /// With PreventScaling true, the FixedHeight and FixedWidth styles keep WinForms
        /// auto-scaling from changing the button's size. The height is first set from the current
        /// iButtonSize, then the Style assignment recomputes iButtonSize for eStyle and resizes the
        /// button again.
        /// </summary>
        private void InitCtrl(bool PreventScaling)
        {
            // Enables standard double-click handling, so the DoubleClick event can be raised for
            // this button.
            SetStyle(ControlStyles.StandardDoubleClick, true);
            SetStyle(ControlStyles.FixedHeight, PreventScaling);
            SetStyle(ControlStyles.FixedWidth, PreventScaling);
            this.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;

            System.Drawing.Size btnSize = Size;
            btnSize.Height = iButtonSize;
            _border_widths = new Padding(1, 1, 1, 1);
            Size = btnSize;
            Style = eStyle;
        }

        /// <summary>
        /// Stores the flag locally without passing it to the base, so layout never auto-sizes the
        /// control itself; OnSizeChanged does the widening.
        /// </summary>
        public override bool AutoSize
        {
            get { return bAutoSize; }
            set { bAutoSize = value; }
        }

        /// <summary>
        /// Runs on every size change in three steps: force the style's height, widen AutoSize
        /// buttons to fit their text, then reload and rescale the default picture to the new
        /// height. Assigning Size inside re-enters this method, but on that second pass the sizes
        /// already match, so it stops. Example: a Klein3D button with text that the designer
        /// stretches to 100x40 comes back as 100x25; the same button without text becomes 25x25.
        /// </summary>
        protected override void OnSizeChanged(EventArgs e)
        {
            if (iButtonSize > 0)
            {
                if (this.Size.Height != iButtonSize || (!bStandardButtonMitText && this.Size.Width != iButtonSize))
                {
                    System.Drawing.Size btnSize = this.Size;
                    btnSize.Height = iButtonSize;
                    if (!bStandardButtonMitText)
                        btnSize.Width = iButtonSize;
                    this.Size = btnSize;
                }
            }

            // When this branch is taken, base.OnSizeChanged is skipped, so the SizeChanged event
            // is not raised for this change.
            if (AutoSize && bStandardButtonMitText)
            {
                // The width is measured without the ampersand, which is not drawn, then scaled by
                // DpiX/96; for example, 60 pixels at 144 DPI become 90.
                int iWidth = (int)staticFuncs.TextWidth(this, Text.Replace("&", ""));

                Graphics g = this.CreateGraphics();
                iWidth = (int)((float)iWidth * g.DpiX / 96f);

                // Room for the picture: with 90 pixels of text, a Klein3D button needs 122, while
                // a Gross3D button needs 118.
                if (_image != null)
                {
                    if (this.eStyle == BtnStyle.Klein3D || this.eStyle == BtnStyle.Standard_klein)
                        iWidth += 32;
                    else
                        iWidth += 28;
                }
                // DreiPunkte buttons are always set to the text width plus 10 and may shrink. All
                // other types only ever grow, because the width is changed only when it is below
                // the measured value.
                if (this.StandardButtonType == BtnStdType.DreiPunkte)
                    this.Width = iWidth + 10;
                else if (this.Width < iWidth)
                    this.Width = iWidth;
            }
            else
                base.OnSizeChanged(e);

            // Non-User types get their picture reloaded and rescaled to the new height on every
            // resize, unless UIGlobalVars.useTextNotIcons is set. bInternalImage is raised just
            // around the Image assignment so that the User-only rule lets it through.
            if (this.eStdType != BtnStdType.User)
            {
                string sText = GetDefaultCaption(this.eStdType, this.Text, bStandardButtonMitText);
                if (!UIGlobalVars.useTextNotIcons)
                {
                    _image = GetDefaultBitmap(eStdType);
                    if (_image != null)
                    {
                        _image = Themes.ScaleImageToFit(this.Height - 4, this.Padding.Vertical, _image);
                        bInternalImage = true;
                        this.Image = _image;
                        bInternalImage = false;
                    }
                }
            }
        }


        /// <summary>
        /// Makes the protected OnPaint callable from the rest of the assembly, so another component
        /// can have this button draw into a PaintEventArgs it supplies.
        /// </summary>
        internal void DoPaint(PaintEventArgs e)
        {
            this.OnPaint(e);
        }

        /// <summary>
        /// Two paths. With FlatStyle.Flat, the base paints first, then this method draws its own
        /// border lines and, when focused, a dotted frame. Otherwise, the Toolbar and ToolbarMenue
        /// styles paint the picture, text and arrow entirely themselves without the base, and every
        /// other style is left to the base.
        /// </summary>
        protected override void OnPaint(System.Windows.Forms.PaintEventArgs e)
        {
            if (FlatStyle == FlatStyle.Flat)
            {
                base.OnPaint(e);

                Rectangle rect = new Rectangle(Point.Empty, Size);
                Pen p;
                // Buttons placed directly on an XPSAbschluss or XPSAbschlussMenu get the dark
                // default colour for their outer frame; all others get the normal default border
                // colour.
                if (this.Parent is XPSAbschluss)
                {
                    p = new Pen(UIGlobalVars.DefaultBorderColorDark, 1.0f);
                }
                else if (this.Parent is XPSAbschlussMenu)
                {
                    p = new Pen(UIGlobalVars.DefaultBorderColorDark, 1.0f);
                }
                else
                {
                    p = new Pen(UIGlobalVars.DefaultBorderColor, 1.0f);
                }

                // When FlatAppearance has a border colour set, the side lines use the active
                // theme's border colour and no outer frame is drawn. Otherwise, a one-pixel frame
                // is drawn in the pen chosen above, and the side lines use the dark default
                // colour.
                Color c = FlatAppearance.BorderColor;
                if (FlatAppearance != null && FlatAppearance.BorderColor != null && !FlatAppearance.BorderColor.IsEmpty)
                {
                    c = Themes.Act.BorderColor;
                }
                else
                {
                    c = UIGlobalVars.DefaultBorderColorDark;
                    e.Graphics.DrawRectangle(p, 0, 0, this.Width - 1, this.Height - 1);
                }

                // Each side gets a line as thick as its entry in FlatAppearanceBorderWidths, and 0
                // skips that side. For example, Padding(0, 0, 0, 2) draws only a two-pixel line
                // along the bottom.
                if (this._border_widths.Left > 0)
                {
                    p = new Pen(c, (float)this._border_widths.Left);
                    e.Graphics.DrawLine(p, 0, 0, 0, this.Height - 1);// links
                }

                if (this._border_widths.Top > 0)
                {
                    p = new Pen(c, (float)this._border_widths.Top);
                    e.Graphics.DrawLine(p, 0, 0, this.Width - 1, 0);//oben
                }

                if (this._border_widths.Right > 0)
                {
                    p = new Pen(c, (float)this._border_widths.Right);
                    e.Graphics.DrawLine(p, this.Width - 1, 0, this.Width - 1, this.Height - 1);//rechts
                }
                if (this._border_widths.Bottom > 0)
                {
                    p = new Pen(c, (float)this._border_widths.Bottom);
                    e.Graphics.DrawLine(p, 0, this.Height - 1, this.Width - 1, this.Height - 1);//unten
                }

                // The focus frame is inset by 4 pixels; on a 100x25 button it spans x 4 to 95 and
                // y 4 to 20.
                if (Focused)
                {
                    Rectangle rc = new Rectangle(4, 4, Width - 9, Height - 9);
                    Pen pFocus = Themes.Act.FocusPen;
                    pFocus.DashStyle = System.Drawing.Drawing2D.DashStyle.Dot;
                    e.Graphics.DrawRectangle(pFocus, rc);
                }
            }
            else
            {
                // Centring uses the clip rectangle's width, which matches the control's width only
                // on a full repaint. Example: with a picture, p.X starts at 22; for a width of 100
                // and text 40 pixels wide, the text starts at 22 + 78/2 - 20 = 41. Without a
                // picture, the start is 2.
                if (this.eStyle == BtnStyle.Toolbar || this.eStyle == BtnStyle.ToolbarMenue)
                {
                    Rectangle r = new Rectangle(0, e.ClipRectangle.Top, e.ClipRectangle.Width, e.ClipRectangle.Height);
                    Point p = new Point(2, 5);
                    if (base.Image != null)
                    {
                        p.X = 22;
                        // The picture is drawn at its own size at (1, 3); it is not scaled to the
                        // button here.
                        e.Graphics.DrawImage(base.Image, 1, 3);
                    }
                    System.Drawing.Size szText = new Size();
                    szText = TextRenderer.MeasureText(e.Graphics, Text, this.Font);
                    p.X = p.X + ((r.Width - p.X) / 2) - (szText.Width / 2);
                    TextRenderer.DrawText(e.Graphics, Text, this.Font, p, this.ForeColor);

                    Pen p1 = new Pen(Color.Black, 1);
                    // Draws a small filled down arrow near the right edge. On an 80x24 button, its
                    // corners are (71,11), (75,11) and (73,13), inside the 14-pixel drop-down
                    // strip that starts at x 66.
                    if (this.eStyle == BtnStyle.ToolbarMenue)
                    {
                        int i = 1;

                        Brush b1 = new SolidBrush(Color.Black);
                        Point[] pFrame = new Point[3];
                        pFrame[0].X = this.Size.Width - 9;
                        pFrame[0].Y = (this.Size.Height / 2) - i;
                        pFrame[1].X = this.Size.Width - 5;
                        pFrame[1].Y = (this.Size.Height / 2) - i;
                        pFrame[2].X = this.Size.Width - 7;
                        pFrame[2].Y = (this.Size.Height / 2) + i;
                        e.Graphics.DrawPolygon(p1, pFrame);
                        e.Graphics.FillPolygon(b1, pFrame);
                    }

                    // While hovered, a one-pixel black frame is drawn; ToolbarMenue also gets a
                    // vertical line that separates the drop-down strip from the rest of the
                    // button.
                    if (iMouseEnter != 0 && (this.eStyle == BtnStyle.Toolbar || this.eStyle == BtnStyle.ToolbarMenue))
                    {
                        e.Graphics.DrawRectangle(p1, 0, 0, this.Size.Width - 1, this.Size.Height - 1);
                        if (eStyle == BtnStyle.ToolbarMenue)
                            e.Graphics.DrawLine(p1, this.Size.Width - DOPDOWN_WIDTH, 0, this.Size.Width - DOPDOWN_WIDTH, this.Size.Height - 1);
                    }
                }
                else
                {
                    base.OnPaint(e);
                }
            }
        }

        protected override void OnMouseEnter(EventArgs e)
        {
            // The flag is set before the base handler runs, so a repaint raised from there already
            // sees the hover state.
            iMouseEnter = 1;
            base.OnMouseEnter(e);
        }

        protected override void OnMouseLeave(EventArgs e)
        {
            iMouseEnter = 0;
            base.OnMouseLeave(e);
        }

        /// <summary>
        /// Reads as null while a theme is active or the type is not User. Assignments are ignored
        /// for non-User types, so the Style setter's clearing and its ToolbarMenue gradient only
        /// take effect on User buttons.
        /// </summary>
        [Category("galvolin.ui")]
        public override System.Drawing.Image BackgroundImage
        {
            get
            {
                if (Themes.IsTheme)
                    return null;
                if (this.eStdType != BtnStdType.User)
                    return null;
                else
                    return base.BackgroundImage;
            }
            set
            {
                if (this.eStdType == BtnStdType.User)
                    base.BackgroundImage = value;
            }
        }

        /// <summary>
        /// For non-User types the getter returns null even though base.Image holds the default
        /// picture. That is why MinWidth also checks base.Image, and why outside code cannot read
        /// the default picture through this property.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(null), Description("Gibt zurück und legt fest, ein benutzerdefiniertes Bild. Dies funktioniert nur wenn BtnStdType == User ist.")]
        public new Image Image
        {
            get
            {
                if (this.eStdType != BtnStdType.User)
                    return null;
                return base.Image;
            }
            set
            {
                if (bInternalImage == true || this.eStdType == BtnStdType.User)
                    base.Image = value;
            }
        }

        /// <summary>
        /// Writes base.Image directly, bypassing the User-only rule. For a non-User type with a
        /// default picture, the next size change replaces the image with that picture again.
        /// </summary>
        [Browsable(false)]
        public void SetImage(Image image)
        {
            base.Image = image;
        }

        [Browsable(false)]
        public void SetBackColor(Color color)
        {
            base.BackColor = color;
        }

        /// <summary>
        /// Bypasses the Text override, so the string is shown as given, even on a button whose type
        /// would otherwise map it to a default caption.
        /// </summary>
        [Browsable(false)]
        public void SetText(string text)
        {
            base.Text = text;
        }

        /// <summary>
        /// Removes ampersands so access-key markers do not show in the tooltip; does nothing
        /// without a provider from the tooltip constructor.
        /// </summary>
        [Browsable(false)]
        public void SetToolTip(string text)
        {
            if (_tooltipprovider != null)
                _tooltipprovider.SetToolTip(this, text.Replace("&", ""));
        }

        /// <summary>
        /// For non-User types, the assigned value only survives for types without a default
        /// caption. Examples: an Okay button assigned "Fertig" shows "OK"; an Einstellungen button
        /// assigned "Optionen" shows "Optionen"; with StandardButtonMitText false, any non-User
        /// button shows "".
        /// </summary>
        [Category("galvolin.ui"), Description("Gibt zurück und legt fest, den angezeigten Text. Wenn BtnStdType == User, wird der übergebene Text gesetzt. Sonst wird der Vordefinierte Text benutzt.")]
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                if (this.eStdType == BtnStdType.User)
                {
                    base.Text = value;
                }
                else
                {
                    base.Text = GetDefaultCaption(this.eStdType, value, bStandardButtonMitText);
                }
            }
        }

        /// <summary>
        /// The pressed colour is refreshed from the active theme on every press, before the base
        /// handler processes it. The strip test is strict: on an 80-pixel button, X from 67 to 79
        /// raises DropDownClick, and X = 66 does not.
        /// </summary>
        protected override void OnMouseDown(MouseEventArgs mevent)
        {
            FlatAppearance.MouseDownBackColor = Themes.Act.MouseDownBackColor;
            if (mevent.Button == System.Windows.Forms.MouseButtons.Left)
            {
                if (eStyle == BtnStyle.ToolbarMenue || eStyle == BtnStyle.ButtonMitMenue)
                {
                    if ((mevent.X > (this.Width - DOPDOWN_WIDTH)) && (DropDownClick != null))
                    {
                        System.EventArgs earg = new EventArgs();
                        DropDownClick(this, earg);
                    }
                }
            }
            base.OnMouseDown(mevent);
        }

        /// <summary>
        /// Returns the current Width when the measured text fits. Otherwise it returns the text
        /// width plus room for a picture and margins, rounded up. Example at 96 DPI: text 120 wide,
        /// Width 100, with a picture: Klein3D gives 120 + 22 + 10 = 152, ToolbarMenue gives 120 +
        /// 22 + 3 + 14 = 159, and other styles give 148.
        /// </summary>
        public int MinWidth()
        {
            int iImageWidth = 0;
            // Both properties are checked because the public Image getter returns null for
            // non-User types while base.Image still holds their default picture.
            if (Image != null)
                iImageWidth = 22;
            if (base.Image != null)
                iImageWidth = 22;

            SizeF txtSze;
            Graphics g = this.CreateGraphics();
            txtSze = g.MeasureString(Text.Replace("&", ""), Font);
            txtSze.Width = txtSze.Width * (float)g.DpiX / 96f;

            if (txtSze.Width > Width)
            {
                if (eStyle == BtnStyle.ToolbarMenue)
                    txtSze.Width = txtSze.Width + (float)iImageWidth + 3 + 14f;
                else if (this.eStyle == BtnStyle.Klein3D || this.eStyle == BtnStyle.Standard_klein)
                    txtSze.Width = txtSze.Width + iImageWidth + 10;
                else
                    txtSze.Width = txtSze.Width + iImageWidth + 6;
                // Adding 0.99 before truncating rounds up fractional widths; for example, 151.2
                // becomes 152.
                return (int)((double)txtSze.Width + 0.99);
            }
            else
                return Width;
         }
        /// <summary>
        /// Only the flat painting reads these widths. The setter does not invalidate the control,
        /// so a new value shows on the next repaint.
        /// </summary>
        [DefaultValue(typeof(Padding), "1, 1, 1, 1")]
        public Padding FlatAppearanceBorderWidths
        {
            get { return _border_widths; }
            set
            {
                _border_widths = value;
            }
        }
        /// <summary>
        /// Turned off for the Flat style (eStyle), not for FlatStyle.Flat. The dotted focus frame
        /// in OnPaint depends on FlatStyle and Focused instead.
        /// </summary>
        protected override bool ShowFocusCues
        {
            get { return eStyle != BtnStyle.Flat && base.ShowFocusCues; }
        }
        /// <summary>
        /// Hides the base property but passes straight through to base.Font.
        /// </summary>
        [Category("galvolin.ui"), DefaultValue(null), Description("Gibt zurück und setzt die Schrift des Knopfes")]
        public new Font Font
        {
            get
            {
                return base.Font;
            }

            set
            {
                base.Font = value;
            }
        }
        [Category("galvolin.ui"), Browsable(true), DefaultValue(true), Description("Gibt zurück und legt fest, ob der Knopf ein Standardknopf mit Text ist")]
        public bool StandardButtonMitText
        {
            get
            {
                return bStandardButtonMitText;
            }
            set
            {
                // The square or widened size for this flag is applied by OnSizeChanged and the
                // Style setter, which read it there. For the text, a false value always clears the
                // caption. A true value maps the current text through GetDefaultCaption; for a
                // User button that lookup returns "", so turning the flag on clears a User
                // button's text.
                bStandardButtonMitText = value;
                if (iButtonSize > 0)
                {
                    if (!bStandardButtonMitText)
                    {
                        if (this.Size.Width != iButtonSize)
                        {
                            System.Drawing.Size btnSize = this.Size;
                            btnSize.Height = iButtonSize;
                            btnSize.Width = iButtonSize;
                        }
                    }
                    if (bStandardButtonMitText)
                    {
                        if (this.Size.Width < (iButtonSize * 3))
                        {
                            System.Drawing.Size btnSize = this.Size;
                            btnSize.Height = iButtonSize;
                            btnSize.Width = iButtonSize * 3;
                        }
                    }
                }

                if (bStandardButtonMitText)
                    Text = GetDefaultCaption(this.eStdType, this.Text, bStandardButtonMitText);
                else
                    Text = "";
            }
        }
        /// <summary>
        /// The getter always returns false and the setter discards the value, so existing
        /// assignments still compile and have no effect.
        /// </summary>
        [Category("galvolin.ui"), Browsable(true), DefaultValue(false), Obsolete("Hat keine Funktion mehr. Doppelklick sollte 'normal' funktionieren.")]
        public bool ClickVonDblClickTrennen
        {
            get
            {
                return false;
            }
            set
            {
            }
        }
        /// <summary>
        /// Assigning the current value returns at once, so nothing is reloaded. Switching to User
        /// only changes the field: the existing caption, picture and tooltip stay, and the picture
        /// becomes readable through Image again.
        /// </summary>
        [Browsable(true), Category("galvolin.ui"), DefaultValue(BtnStdType.User), Description("Gibt zurück und legt fest, den Knopf-Typ (es gibt vordefinierte Typen und User)")]
        public BtnStdType StandardButtonType
        {
            get
            {
                return eStdType;
            }
            set
            {
                bool bResize = false;
                if (eStdType == value)
                    return;

                // AutoSize is read before the type changes; when it is on, SetBtnSize widens the
                // button once a picture has been found.
                if (AutoSize)
                    bResize = true;

                eStdType = value;
                if (this.eStdType != BtnStdType.User)
                {
                    // sText only feeds the tooltip fallback here. The visible caption changes when
                    // Text is next assigned, because the Text setter maps it through the same
                    // lookup.
                    string sText = GetDefaultCaption(this.eStdType, this.Text, bStandardButtonMitText);
                    _image = GetDefaultBitmap(eStdType);
                    if (_image != null)
                    {
                        _image = Themes.ScaleImageToFit(this.Height - 4, this.Padding.Vertical, _image);
                        bInternalImage = true;
                        this.Image = _image;
                        bInternalImage = false;
                        this.TextImageRelation = TextImageRelation.ImageBeforeText;
                        // Flat buttons taller than 35 pixels centre their picture, while
                        // everything else puts it top left. The Flat style's fixed height of 36
                        // falls in the first case, and the 25-pixel Klein3D height falls in the
                        // second.
                        if (this.Height > 35 && (this.FlatStyle == FlatStyle.Flat || eStyle == BtnStyle.Flat))
                            this.ImageAlign = System.Drawing.ContentAlignment.MiddleCenter;
                        else
                            this.ImageAlign = System.Drawing.ContentAlignment.TopLeft;

                        if (this.eStyle == BtnStyle.Toolbar || this.eStyle == BtnStyle.ToolbarMenue || bResize)
                            SetBtnSize();
                    }
                    else
                        Image = null;

                    // The tooltip-table entry wins. Without one, the caption without ampersands is
                    // used, and when both are empty, the tooltip is set to "".
                    string sToolTip = GetToolTip(value);
                    if (string.IsNullOrEmpty(sToolTip) && !string.IsNullOrEmpty(sText))
                        SetToolTip(sText.Replace("&", ""));
                    else
                        SetToolTip(sToolTip);
                }
            }
        }
        /// <summary>
        /// Clears the background image, stores the style, sets up flat appearance for the toolbar
        /// styles, recomputes iButtonSize and then forces the height. Any exception is logged and
        /// swallowed, so a failing step can leave the style stored while the size is not yet
        /// adjusted.
        /// </summary>
        [Browsable(true), Category("galvolin.ui"), DefaultValue(BtnStyle.Klein3D), Description("Gibt zurück und legt fest, den Stil für die Anzeige und Verwendung des Knopfes")]
        public BtnStyle Style
        {
            get
            {
                return eStyle;
            }
            set
            {
                try
                {
                    BtnStyle eStylePrevious = eStyle;
                    this.BackgroundImage = null;
                    // A value outside the listed members leaves eStyle unchanged, and the size
                    // below is then recomputed from the previous style.
                    switch (value)
                    {
                        // SetBtnSize runs before iButtonSize is recomputed below; ButtonMitMenue
                        // falls into the default height of 25.
                        case BtnStyle.ButtonMitMenue:
                            eStyle = value;
                            SetBtnSize();
                            break;

                        case BtnStyle.Klein3D:
                        case BtnStyle.Gross3D:
                        case BtnStyle.Standard:
                        case BtnStyle.Flat:
                        case BtnStyle.Standard_klein:
                        case BtnStyle.VarSize3D:
                        case BtnStyle.VarSizeStandard:
                        case BtnStyle.ComboBoxButton:
                        case BtnStyle.HauptmenueButton:
                            eStyle = value;
                            break;

                        // Toolbar styles switch to flat mode without a visible border by making
                        // the border colour match the back colour.
                        case BtnStyle.Toolbar:
                            eStyle = value;
                            this.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
                            this.FlatAppearance.BorderSize = 0;
                            this.FlatAppearance.BorderColor = this.BackColor;
                            SetBtnSize();
                            break;

                        case BtnStyle.ToolbarMenue:
                            eStyle = value;
                            this.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
                            this.FlatAppearance.BorderSize = 0;
                            this.FlatAppearance.BorderColor = this.BackColor;
                            // The gradient is loaded only without an active theme, and the
                            // BackgroundImage setter keeps it only on User buttons.
                            if (!Themes.IsTheme)
                            {
                                this.BackgroundImage = new Bitmap(UIGlobalVars.mAssembly.GetManifestResourceStream("galvolin.ui.Resources.bgBlueGradient.bmp"));
                            }
                            SetBtnSize();
                            break;
                    }

                    switch (eStyle)
                    {
                        case BtnStyle.Gross3D:
                        case BtnStyle.Standard:
                            iButtonSize = 41;
                            break;
                        case BtnStyle.Flat:
                            iButtonSize = 36;
                            break;
                        case BtnStyle.Toolbar:
                        case BtnStyle.ToolbarMenue:
                            iButtonSize = 24;
                            break;
                        case BtnStyle.VarSizeStandard:
                            iButtonSize = 0;
                            break;
                        default:
                            iButtonSize = 25;
                            break;
                    }

                    // Example: switching a 100x25 button to Gross3D makes it 100x41, or 41x41 when
                    // it shows no text. VarSizeStandard skips this block because its size is 0.
                    if (iButtonSize > 0)
                    {
                        if (this.Size.Height != iButtonSize)
                        {
                            System.Drawing.Size btnSize = this.Size;
                            btnSize.Height = iButtonSize;
                            if (!bStandardButtonMitText)
                                btnSize.Width = iButtonSize;
                            this.Size = btnSize;
                        }
                    }
                }
                catch (Exception e)
                {
                    Logger.AppendEx(e);
                }
            }
        }

        /// <summary>
        /// Only non-User types are resized. Because MinWidth returns the current width when the
        /// text fits, this never narrows the button; the height is left to OnSizeChanged, which the
        /// Size assignment triggers.
        /// </summary>
        private void SetBtnSize()
        {
            if (this.eStdType != BtnStdType.User)
            {
                System.Drawing.Size btnSize = this.Size;
                btnSize.Width = MinWidth();
                this.Size = btnSize;
            }
        }

        #region Dispose
        /// <summary>
        /// Disposes the designer container when one exists, then the base control.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion Dispose

        #region Windows.Forms-Designer-generierter Code
        /// <summary>
        /// Designer-generated body: it adds no child controls and only brackets an empty layout
        /// pass.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.ResumeLayout(false);
        }
        #endregion Windows.Forms-Designer-generierter Code                
    }
}
