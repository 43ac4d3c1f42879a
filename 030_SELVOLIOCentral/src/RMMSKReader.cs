/*
 * Maps each RMMSKType_OLD value to an RMMSKProperties_OLD record for a lookup list. The record
 * says which .msk file backs the list, whether its values may be edited, whether the file name is
 * shown, whether the first row stays empty and which external program edits the list. The lookup
 * in RMMSKReader_OLD is a single switch. File-backed entries set only the file name and two or
 * three flags. List-based entries (references, Referate, Sachbearbeiter, users) build combo box
 * items through RMComboBoxHelper and leave the file name empty. Types the switch does not handle
 * yield null.
 */
using System.Windows.Forms;
using System.Collections.Generic;
using galvolin.common.contracts;
using SELVOLIO.SA.Core;
using SELVOLIO.SA.Central.Crypto;
using System;

namespace SELVOLIO.Central
{
    public class RMMSKReader_OLD
    {
        private void Test()
        { 
            
        }

        /// <summary>
        /// Ermittelt anhand der übergebenen Suchmaske-Definition die benötigten Eigenschaften,
        /// zB welche .msk-Datei aus welchem Verzeichnis geladen werden muss
        /// </summary>
        private RMMSKProperties_OLD GetMSKProperties(RMMSKType_OLD type)
        {
            // _properties keeps this null for any type not handled below, and callers receive that
            // null.
            RMMSKProperties_OLD _properties = null;
            ComboBoxItem _item = null;
            List<ComboBoxItem> _list = null;

            // Every matched case builds a new properties object, so a caller that changes the
            // returned instance does not affect later lookups.
            switch (type)
            {
                case RMMSKType_OLD.AAbschr:
                    // Three-argument form: file name, value editable, show file name. Through the
                    // constructor chain, FirstRowEmpty stays false and the edit command line stays
                    // empty.
                    _properties = new RMMSKProperties_OLD("AAbschr.msk", true, false);
                    break;
                case RMMSKType_OLD.AdrAdel:
                    _properties = new RMMSKProperties_OLD("AdrAdel.msk", true, false);
                    break;
                case RMMSKType_OLD.AdrAkad:
                    _properties = new RMMSKProperties_OLD("AdrAkad.msk", true, false);
                    break;
                case RMMSKType_OLD.AdrBeruf:
                    _properties = new RMMSKProperties_OLD("AdrBeruf.msk", true, false);
                    break;
                case RMMSKType_OLD.AdrKenn:
                    _properties = new RMMSKProperties_OLD("AdrKenn.msk", true, false);
                    break;
                case RMMSKType_OLD.AdrKenn2:
                    _properties = new RMMSKProperties_OLD("AdrKenn2.msk", true, false);
                    break;
                case RMMSKType_OLD.AdrLkz:
                    // Unlike the Adr entries above, AdrLkz and AdrRecht are created with value
                    // editing switched off.
                    _properties = new RMMSKProperties_OLD("AdrLkz.msk", false, false);
                    break;
                case RMMSKType_OLD.AdrRecht:
                    _properties = new RMMSKProperties_OLD("AdrRecht.msk", false, false);
                    break;
                case RMMSKType_OLD.AdrStaat:
                    _properties = new RMMSKProperties_OLD("AdrStaat.msk", true, false);
                    break;
                case RMMSKType_OLD.Aktlang:
                    // File names are given literally and need not match the enum name. Aktlang
                    // loads "AktLang.msk", SMSListen loads "SMSListn.msk", and the Kor types load
                    // "masKor…" files.
                    _properties = new RMMSKProperties_OLD("AktLang.msk", true, false);
                    break;
                case RMMSKType_OLD.AktOrt:
                    _properties = new RMMSKProperties_OLD("AktOrt.msk", true, false);
                    break;
                case RMMSKType_OLD.AktStand:
                    _properties = new RMMSKProperties_OLD("AktStand.msk", true, false);
                    break;
                case RMMSKType_OLD.AlarmTxt:
                    _properties = new RMMSKProperties_OLD("AlarmTxt.msk", true, false);
                    break;
                case RMMSKType_OLD.Anliegen:
                    _properties = new RMMSKProperties_OLD("Anliegen.msk", true, false);
                    break;
                case RMMSKType_OLD.Gerichte:
                    _properties = new RMMSKProperties_OLD("Gerichte.msk", true, false);
                    break;
                case RMMSKType_OLD.HFTitel:
                    _properties = new RMMSKProperties_OLD("HFTitel.msk", true, false);
                    break;
                case RMMSKType_OLD.MaskeC1:
                    _properties = new RMMSKProperties_OLD("MaskeC1.msk", true, false);
                    break;
                case RMMSKType_OLD.MaskeC2:
                    _properties = new RMMSKProperties_OLD("MaskeC2.msk", true, false);
                    break;
                case RMMSKType_OLD.MaskeG0:
                    // MaskeG0 and MaskeM0 show their file name but are not editable, while MaskeGE
                    // and MaskeGS do neither.
                    _properties = new RMMSKProperties_OLD("MaskeG0.msk", false, true);
                    break;
                case RMMSKType_OLD.MaskeGE:
                    _properties = new RMMSKProperties_OLD("MaskeGE.msk", false, false);
                    break;
                case RMMSKType_OLD.MaskeGS:
                    _properties = new RMMSKProperties_OLD("MaskeGS.msk", false, false);
                    break;
                case RMMSKType_OLD.MaskeM0:
                    _properties = new RMMSKProperties_OLD("MaskeM0.msk", false, true);
                    break;
                case RMMSKType_OLD.MaskeS0:
                    // MaskeS0 is the only entry built with a bool as fourth argument, so it is the
                    // only one with FirstRowEmpty true. A bool in that position selects the
                    // firstRowEmpty overload, not the edit-command-line one.
                    _properties = new RMMSKProperties_OLD("MaskeS0.msk", false, true, true);
                    break;
                case RMMSKType_OLD.MBuText:
                    _properties = new RMMSKProperties_OLD("MBuText.msk", true, false);
                    break;
                case RMMSKType_OLD.OPKennZ:
                    _properties = new RMMSKProperties_OLD("OPKennZ.msk", false, false);
                    break;
                case RMMSKType_OLD.Orte:
                    _properties = new RMMSKProperties_OLD("Orte.msk", true, false);
                    break;
                case RMMSKType_OLD.Rubrik:
                    _properties = new RMMSKProperties_OLD("Rubrik.msk", false, false);
                    break;
                case RMMSKType_OLD.SchlagW:
                    _properties = new RMMSKProperties_OLD("SchlagW.msk", true, false);
                    break;
                case RMMSKType_OLD.SMSListe:
                    _properties = new RMMSKProperties_OLD("SMSListe.msk", true, false);
                    break;
                case RMMSKType_OLD.SMSListen:
                    _properties = new RMMSKProperties_OLD("SMSListn.msk", true, false);
                    break;
                case RMMSKType_OLD.StdAntw:
                    _properties = new RMMSKProperties_OLD("StdAntw.msk", true, false);
                    break;
                case RMMSKType_OLD.TArt:
                    _properties = new RMMSKProperties_OLD("TArt.msk", true, false);
                    break;
                case RMMSKType_OLD.TermTxt:
                    _properties = new RMMSKProperties_OLD("TermTxt.msk", true, false);
                    break;
                case RMMSKType_OLD.TextInfo:
                    _properties = new RMMSKProperties_OLD("TextInfo.msk", false, false);
                    break;
                case RMMSKType_OLD.TextL:
                    _properties = new RMMSKProperties_OLD("TextL.msk", false, true);
                    break;
                case RMMSKType_OLD.TextWV:
                    // TextWV is the only .msk entry where both value editing and file-name display
                    // are true.
                    _properties = new RMMSKProperties_OLD("TextWV.msk", true, true);
                    break;
                case RMMSKType_OLD.VBGrund:
                    _properties = new RMMSKProperties_OLD("VBGrund.msk", true, false);
                    break;
                case RMMSKType_OLD.ZBuText:
                    _properties = new RMMSKProperties_OLD("ZBuText.msk", true, false);
                    break;
                case RMMSKType_OLD.ZMaske:
                    _properties = new RMMSKProperties_OLD("ZMaske.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske0:
                    _properties = new RMMSKProperties_OLD("ZMaske0.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske1:
                    _properties = new RMMSKProperties_OLD("ZMaske1.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske2:
                    _properties = new RMMSKProperties_OLD("ZMaske2.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske3:
                    _properties = new RMMSKProperties_OLD("ZMaske3.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske4:
                    _properties = new RMMSKProperties_OLD("ZMaske4.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske5:
                    _properties = new RMMSKProperties_OLD("ZMaske5.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske55:
                    _properties = new RMMSKProperties_OLD("ZMaske55.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske6:
                    _properties = new RMMSKProperties_OLD("ZMaske6.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske7:
                    _properties = new RMMSKProperties_OLD("ZMaske7.msk", false, true);
                    break;
                case RMMSKType_OLD.ZMaske8:
                    _properties = new RMMSKProperties_OLD("ZMaske8.msk", false, true);
                    break;
                case RMMSKType_OLD.ZVTPfand:
                    _properties = new RMMSKProperties_OLD("ZVTPfand.msk", false, true);
                    break;
                case RMMSKType_OLD.ZVZusatz:
                    _properties = new RMMSKProperties_OLD("ZVZusatz.msk", false, true);
                    break;
                case RMMSKType_OLD.e_begl:
                    _properties = new RMMSKProperties_OLD("e_begl.msk", false, true);
                    break;
                case RMMSKType_OLD.eaBermerk:
                    _properties = new RMMSKProperties_OLD("eaBemerk.msk", false, true);
                    break;
                case RMMSKType_OLD.benvwsql1:
                    _properties = new RMMSKProperties_OLD("benvwsql1.msk", false, true);
                    break;
                case RMMSKType_OLD.KorBN:
                    // Each Kor type maps to a file with the "mas" prefix; all of them are
                    // read-only and show the file name.
                    _properties = new RMMSKProperties_OLD("masKorBN.msk", false, true);
                    break;
                case RMMSKType_OLD.KorG:
                    _properties = new RMMSKProperties_OLD("masKorG.msk", false, true);
                    break;
                case RMMSKType_OLD.KorGU:
                    _properties = new RMMSKProperties_OLD("masKorGU.msk", false, true);
                    break;
                case RMMSKType_OLD.KorI:
                    _properties = new RMMSKProperties_OLD("masKorI.msk", false, true);
                    break;
                case RMMSKType_OLD.KorM:
                    _properties = new RMMSKProperties_OLD("masKorM.msk", false, true);
                    break;
                case RMMSKType_OLD.KorMU:
                    _properties = new RMMSKProperties_OLD("masKorMU.msk", false, true);
                    break;
                case RMMSKType_OLD.KorW:
                    _properties = new RMMSKProperties_OLD("masKorW.msk", false, true);
                    break;
                case RMMSKType_OLD.KorWN:
                    _properties = new RMMSKProperties_OLD("masKorWN.msk", false, true);
                    break;
                case RMMSKType_OLD.AktenKennzeichen:
                    // List-based types pass an empty file name because their items are built by
                    // RMComboBoxHelper into _list instead of coming from a .msk file.
                    _list = RMComboBoxHelper.CreateComboBoxItems_RMReferenceShortcuts();
                    _properties = new RMMSKProperties_OLD("", false, false);
                    break;
                case RMMSKType_OLD.Referate:
                    _list = RMComboBoxHelper.CreateComboBoxItems_RMReferate();
                    // A string as fourth argument selects the edit-command-line overload. The
                    // concatenation adds no separator, so it relies on GetExePath returning a path
                    // that already ends with one.
                    _properties = new RMMSKProperties_OLD("", false, false, RMHelper.GetExePath() + "32fibu.exe /M:F35");
                    break;
                case RMMSKType_OLD.Sachbearbeiter:
                    _list = RMComboBoxHelper.CreateComboBoxItems_RMSBs();
                    // Below conversion level RuntimeV8 the editor is 32dienst.exe with the current
                    // user number. From RuntimeV8 on it is startnet.exe with argument "nebv" from
                    // the SELVOLIONET folder.
                    if (!RMHelper.RMRuntime.RAbWelcherKonvertierungsStand(Konvertierungsstand.RuntimeV8))
                    {
                        // The user number and the mode switch are joined by the character with
                        // code 27 instead of a space. Sachbearbeiter passes /M:D33, and
                        // Benutzerliste below passes /M:D31.
                        _properties = new RMMSKProperties_OLD("", false, false, RMHelper.GetExePath() + "32dienst.exe " + RMHelper.GetRMCurrentUserNumber() + (char)27 + "/M:D33");
                    }
                    else
                    {
                        // Sachbearbeiter and Benutzerliste get the identical command here, so at
                        // RuntimeV8 and later both open the same editor.
                        _properties = new RMMSKProperties_OLD("", false, false, RMHelper.GetSELVOLIONETPath() + "startnet.exe nebv");
                    }
                    break;
                case RMMSKType_OLD.Benutzerliste:
                    _list = RMComboBoxHelper.CreateComboBoxItems_RMUsers();
                    if (!RMHelper.RMRuntime.RAbWelcherKonvertierungsStand(Konvertierungsstand.RuntimeV8))
                    {
                        _properties = new RMMSKProperties_OLD("", false, false, RMHelper.GetExePath() + "32dienst.exe " + RMHelper.GetRMCurrentUserNumber() + (char)27 + "/M:D31");
                    }
                    else
                    {
                        _properties = new RMMSKProperties_OLD("", false, false, RMHelper.GetSELVOLIONETPath() + "startnet.exe nebv");
                    }
                    break;
                case RMMSKType_OLD.Jobliste:
                    // Jobliste gets a single placeholder item "<NICHT IMPLEMENTIERT>" and is still
                    // flagged editable.
                    _list = RMComboBoxHelper.CreateComboBoxItems_String("<NICHT IMPLEMENTIERT>");
                    _properties = new RMMSKProperties_OLD("", true, false);
                    break;
                // The NEBV variants reuse the user and clerk item lists but carry an empty edit
                // command line.
                case RMMSKType_OLD.NEBVBenutzer:
                    _list = RMComboBoxHelper.CreateComboBoxItems_RMUsers();
                    _properties = new RMMSKProperties_OLD("", false, false);
                    break;
                case RMMSKType_OLD.NEBVSachbearbeiter:
                    _list = RMComboBoxHelper.CreateComboBoxItems_RMSBs();
                    _properties = new RMMSKProperties_OLD("", false, false);
                    break;
                case RMMSKType_OLD.TerminOrteListe:
                    // TerminOrteListe and FristGrundListe set neither a file nor a list, only the
                    // editable flag.
                    _properties = new RMMSKProperties_OLD("", true, false);
                    break;
                case RMMSKType_OLD.FristGrundListe:
                    _properties = new RMMSKProperties_OLD("", true, false);
                    break;
                default:
                    // Any value not listed falls through with _properties still null.
                    break;
            }

            return _properties;
        }
    }

    /// <summary>
    /// Property bag in which every field has a public getter and setter. All constructors except
    /// the parameterless one funnel into the five-argument constructor.
    /// </summary>
    [Serializable()]
    internal class RMMSKProperties_OLD
    {
        private string _file = "";
        private bool _valueEditable = false;
        private bool _showFileName = false;
        private bool _firstRowEmpty = false;
        private string _editCommandLine = "";

        /// <summary>
        /// Keeps the field initialisers: empty file and command line, and all three flags false.
        /// </summary>
        public RMMSKProperties_OLD()
        { 
            
        }

        /// <summary>
        /// Fills firstRowEmpty with false and editCommandLine with "" before delegating to the full
        /// constructor.
        /// </summary>
        public RMMSKProperties_OLD(string fileName, bool valueEditable, bool showFileName) :
            this(fileName, valueEditable, showFileName, false, "")
        {
        
        }

        /// <summary>
        /// Differs from the next overload only in the type of the fourth argument: a string sets
        /// EditCommandLine, a bool sets FirstRowEmpty, and the other value gets its default.
        /// </summary>
        public RMMSKProperties_OLD(string fileName, bool valueEditable, bool showFileName, string editCommandLine) :
            this(fileName, valueEditable, showFileName, false, editCommandLine)
        {

        }

        public RMMSKProperties_OLD(string fileName, bool valueEditable, bool showFileName, bool firstRowEmpty) :
            this(fileName, valueEditable, showFileName, firstRowEmpty, "")
        {

        }

        /// <summary>
        /// Assigns the arguments as given with no checks, so a null file name or command line is
        /// stored unchanged.
        /// </summary>
        public RMMSKProperties_OLD(string fileName, bool valueEditable, bool showFileName, bool firstRowEmpty, string editCommandLine)
        {
            _file = fileName;
            _valueEditable = valueEditable;
            _showFileName = showFileName;
            _firstRowEmpty = firstRowEmpty;
            _editCommandLine = editCommandLine;
        }

        /// <summary>
        /// Setters allow any value to change after construction, and nothing checks consistency,
        /// such as an empty File with ShowFileName true.
        /// </summary>
        public string File
        {
            get
            {
                return _file;
            }
            set
            {
                _file = value;
            }
        }

        public bool ValueEditable
        {
            get
            {
                return _valueEditable;
            }
            set
            {
                _valueEditable = value;
            }
        }

        public string EditCommandLine
        {
            get
            {
                return _editCommandLine;
            }
            set
            {
                _editCommandLine = value;
            }
        }

        public bool ShowFileName
        {
            get
            {
                return _showFileName;
            }
            set
            {
                _showFileName = value;
            }
        }

        public bool FirstRowEmpty
        {
            get
            {
                return _firstRowEmpty;
            }
            set
            {
                _firstRowEmpty = value;
            }
        }
    }
}
