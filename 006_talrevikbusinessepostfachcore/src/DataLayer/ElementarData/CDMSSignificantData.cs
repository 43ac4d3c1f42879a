/*
 * Holds the filing metadata for one incoming mailbox document and maps each property onto a shared
 * DMSDocumentFields record and a CEPFFile. Setting the pool or file number looks up a CAktenInfo,
 * copies its number into the record and clears the subfolder, so pool must be set before file
 * number and file number before subfolder. Constructors given a file pre-fill the record, read
 * older metadata from the file's legacy info file unless the file can deserialize, and stamp the
 * receipt date. Property descriptions and the framework instance are static and shared by every
 * instance.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Linq.Expressions;
using System.Windows.Forms;
using System.Xml.Serialization;
using talrevik.business.documentmanager;
using talrevik.business.documentmanager.Interfaces;
using talrevik.business.epostfach.core.Common;
using talrevik.business.epostfach.core.Common.Data;
using talrevik.business.epostfach.core.DataLayer.ElementarData.Interfaces;
using talrevik.business.epostfach.core.Framework;
using talrevik.business.epostfach.core.Framework.Helper;
using talrevik.business.stammdaten.bearbeiter;
using talrevik.central.generic.output;
using talrevik.central.generic.output.Interfaces;
using talrevik.central.global.definitions.constants;
using talrevik.central.trace.utility;
using galvolin.bu.dms;
using galvolin.bu.dms.Data;
using galvolin.bu.dms.DMSData;
using galvolin.central.framework;
using galvolin.central.routines;
using galvolin.common.ramain;
using Selvolio.EAkte.Library.WF.Data;

namespace talrevik.business.epostfach.core.DataLayer.ElementarData
{
    public class CDMSSignificantData : IDMSSignificantData, IHasPropDesc
    {
        #region ATTRIBUTES
        /// <summary>
        /// Written only through the sRADatPathUsed setter and read back through sLastUsedRADatPath;
        /// the sRADatPathUsed getter reads the environment instead.
        /// </summary>
        private string _sLastUsedRADatPath = "";
        /// <summary>
        /// Cached short code of the document owner, kept in step with DocumentOwner by the
        /// iDMSDokBearbeiter and sDMSDokBearbeiter setters.
        /// </summary>
        private string _sDMSDokBearbeiterKuerzel = "";

        /// <summary>
        /// The record almost every property reads and writes; AsDMSDocumentFields hands out this
        /// same instance.
        /// </summary>
        protected DMSDocumentFields _theDMSDocumentFields = new DMSDocumentFields();
        protected CEPFFile _theFile;
        /// <summary>
        /// Null until sAkte or sPool is assigned; the file-number getters return "" and bAkteOk
        /// returns false while it is null.
        /// </summary>
        protected CAktenInfo _theAktenInfo;
        /// <summary>
        /// The file number exactly as last assigned through sAkte; the pool setters use it to look
        /// the number up again in a new pool and then replace it with the number that lookup
        /// returns.
        /// </summary>
        protected string _sAkteOhneDP = string.Empty;
        #endregion

        #region PROPERTIES
        public virtual string sFullpath
        {
            get
            {
                // Path handling is delegated entirely to the CEPFFile instance.
                return _theFile.sFilePath;
            }
            set
            {
                // The record gets the path as CEPFFile reports it after setNewFile, not the raw
                // value, and both the current and the original file name are overwritten.
                _theFile.setNewFile(value);
                _theDMSDocumentFields.DateinameOrg = _theDMSDocumentFields.Dateiname = _theFile.sFilePath;
            }
        }

        public virtual string sNurPfad
        {
            get
            {
                return _theFile.sNurPfad;
            }
        }

        public virtual string sNurDateiname
        {
            get
            {
                return _theFile.sNurDateiname;
            }
        }
        #endregion

        #region PROPERTIES für DMSDocumentFields
        public virtual string sAkte
        {
            get
            {
                // Returns the number resolved by the lookup, which may differ from the text that
                // was assigned to sAkte.
                if (_theAktenInfo != null)
                {
                    return _theAktenInfo.sAktennummer;
                }
                return "";
            }
            set
            {
                // The raw value is kept so a later pool change can redo the lookup.
                _sAkteOhneDP = value;
                // The lookup uses the pool currently in the record, so assigning sAkte before
                // sPool resolves the number against the old pool.
                _theAktenInfo = CAktenInfo.getAktenInfo(value, sPool);
                // Copies the resolved number into the record and empties sUnterordner, so a
                // subfolder must be assigned after the file number.
                checkAktenIntegrity();
            }
        }

        public virtual string sAkteKurz
        {
            get
            {
                if (_theAktenInfo != null)
                {
                    return _theAktenInfo.AktenNr.AktenBezeichnungKurz;
                }
                return "";
            }
        }

        public virtual string sAkteLang
        {
            get
            {
                if (_theAktenInfo != null)
                {
                    return _theAktenInfo.AktenNr.AktenBezeichnungLang;
                }
                return "";
            }
        }

        public virtual string sAkteKurzExtended
        {
            get
            {
                if (_theAktenInfo != null)
                {
                    return _theAktenInfo.AktenNr.AktenBezeichnungKurzExtended;
                }
                return "";
            }
        }

        public virtual string sAkteLangExtended
        {
            get
            {
                if (_theAktenInfo != null)
                {
                    return _theAktenInfo.AktenNr.AktenBezeichnungLangExtended;
                }
                return "";
            }
        }

        public virtual string sAktenSB
        {
            get
            {
                if (_theAktenInfo != null)
                {
                    return _theAktenInfo.AktenNr.AktenSachbearbeiter;
                }
                return "";
            }
        }

        public virtual string sAktenSBBezeichnung
        {
            get
            {
                if (_theAktenInfo != null)
                {
                    return _theAktenInfo.AktenNr.AktenSachbearbeiter;
                }
                return "";
            }
        }

        public virtual string sDSNr
        {
            get
            {
                return _theDMSDocumentFields.RecordID.ToString();
            }
        }

        public virtual string sAbsender
        {
            get
            {
                return _theDMSDocumentFields.AbsenderEmpfaenger;
            }
            set
            {
                _theDMSDocumentFields.AbsenderEmpfaenger = value;
                // EmpfaengerArt follows the sender: a non-empty sender turns Undefiniert into
                // Absendend but leaves any other kind alone, and an empty or null sender always
                // resets it to Undefiniert.
                bool __isAbsEmpty = string.IsNullOrEmpty(value);
                if (!__isAbsEmpty && this.EmpfaengerArt == EmpfaengerArt.Undefiniert)
                {
                    _theDMSDocumentFields.EmpfaengerArt = EmpfaengerArt.Absendend;
                }
                else if (__isAbsEmpty)
                {
                    _theDMSDocumentFields.EmpfaengerArt = EmpfaengerArt.Undefiniert;
                }
            }
        }

        public virtual galvolin.bu.dms.EmpfaengerArt EmpfaengerArt
        {
            get
            {
                return _theDMSDocumentFields.EmpfaengerArt;
            }
            set
            {
                // A defined kind is accepted only while a sender is present. Example: with
                // sAbsender empty, setting Absendend stores Undefiniert; assign sAbsender first
                // and the same call stores Absendend.
                if (value != EmpfaengerArt.Undefiniert)
                {
                    if (string.IsNullOrEmpty(sAbsender))
                        _theDMSDocumentFields.EmpfaengerArt = EmpfaengerArt.Undefiniert;
                    else
                        _theDMSDocumentFields.EmpfaengerArt = value;
                }
                else
                {
                    _theDMSDocumentFields.EmpfaengerArt = value;
                }
            }
        }

        public virtual string sBemerkung
        {
            get
            {
                return _theDMSDocumentFields.Bemerkung;
            }
            set
            {
                _theDMSDocumentFields.Bemerkung = value;
            }
        }

        public virtual System.DateTime dtDatum
        {
            get
            {
                return _theDMSDocumentFields.Dokumentdatum;
            }
            set
            {
                _theDMSDocumentFields.Dokumentdatum = value;
            }
        }

        /// <summary>
        /// in DB Eingangsdatum
        /// </summary>
        public virtual System.DateTime dtZugangsdatum
        {
            get
            {
                // Reads Value of a nullable date, which throws while no date is set; every
                // constructor sets the date, and the setter only stores non-null values.
                return _theDMSDocumentFields.Eingangsdatum.Value;
            }

            set
            {
                _theDMSDocumentFields.Eingangsdatum = value;
            }
        }

        public virtual string sSchlagW
        {
            get
            {
                return _theDMSDocumentFields.Schlagwort;
            }
            set
            {
                _theDMSDocumentFields.Schlagwort = value;
            }
        }

        public virtual string sRubrik
        {
            get
            {
                return _theDMSDocumentFields.Rubrik;
            }
            set
            {
                _theDMSDocumentFields.Rubrik = value;
            }
        }

        /// <summary>
        /// in DB BENUTZERPOSTFACH
        /// </summary>
        public virtual string sPosteing
        {
            get
            {
                return _theDMSDocumentFields.BenPostfach.ToString();
            }
            set
            {
                // short.TryParse resets the out value to 0 on failure, so input such as "abc" or
                // "40000" stores 0. Input such as "12" stores 12.
                short __postf = -1;
                if (short.TryParse(value, out __postf))
                {
                    _theDMSDocumentFields.BenPostfach = __postf;
                }
                else
                {
                    _theDMSDocumentFields.BenPostfach = __postf;
                }
            }
        }

        public virtual string sRAEPost_AbSAkte
        {
            get
            {
                return _theDMSDocumentFields.RA_EPostAbsAkte;
            }
            set
            {
                _theDMSDocumentFields.RA_EPostAbsAkte = value;
            }
        }

        public virtual string sRAEPost_AbsName
        {
            get
            {
                return _theDMSDocumentFields.RA_EPostAbsName;
            }

            set
            {
                _theDMSDocumentFields.RA_EPostAbsName = value;
            }
        }

        public virtual string sRAEPost_AbsSB
        {
            get
            {
                return _theDMSDocumentFields.RA_EPostEmpfSB;
            }
            set
            {
                _theDMSDocumentFields.RA_EPostEmpfSB = value;
            }
        }

        public virtual string sRAEPost_AbsAdresse
        {
            get
            {
                // Alias of sRAEPost_AbsName: both names read and write the same record field.
                return this.sRAEPost_AbsName;
            }
            set
            {
                this.sRAEPost_AbsName = value;
            }
        }

        public virtual string sRAEPost_EmpfName
        {
            get
            {
                return _theDMSDocumentFields.RA_EPostEmpfName;
            }
            set
            {
                _theDMSDocumentFields.RA_EPostEmpfName = value;
            }
        }

        public virtual string sRAEPost_EmpfSB
        {
            get
            {
                return _theDMSDocumentFields.RA_EPostEmpfSB;
            }
            set
            {
                _theDMSDocumentFields.RA_EPostEmpfSB = value;
            }
        }

        public virtual string sRAEPost_EmpfAdresse
        {
            get
            {
                // Alias of sRAEPost_EmpfName, so a name and an address cannot be held separately.
                return this.sRAEPost_EmpfName;
            }
            set
            {
                this.sRAEPost_EmpfName = value;
            }
        }

        /// <summary>
        /// Held only on this object, not in the record.
        /// </summary>
        public virtual string sRAEPost_EmpfCCAdresse { get; set; }

        /// <summary>
        /// Stempelfeld, nicht in DB
        /// </summary>
        public virtual string sStamp { get; set; }

        [XmlIgnore]
        public virtual DMSDocumentFields.EnumQuelle Quelle
        {
            get
            {
                return _theDMSDocumentFields.Quelle;
            }

            set
            {
                // Zero and negative enum values are ignored and the stored source stays unchanged.
                if ((int)value > 0)
                    _theDMSDocumentFields.Quelle = value;
            }
        }

        [Browsable(false)]
        public virtual int QuelleIntValue
        {
            get
            {
                return (int)Quelle;
            }
            set
            {
                // Values of 0 or less are ignored. Larger ones are narrowed to short and then cast
                // to the enum. If the assignment throws, the source falls back to POSTIN.
                try
                {
                    if (value > 0)
                        Quelle = (DMSDocumentFields.EnumQuelle)(short)value;
                }
                catch (Exception)
                {

                    Quelle = DMSDocumentFields.EnumQuelle.POSTIN;
                }
            }
        }

        public virtual DMSDocumentFields.DocumentEncryption Crypto
        {
            get
            {
                return _theDMSDocumentFields.Encryption;
            }
            set
            {
                _theDMSDocumentFields.Encryption = value;
            }
        }

        public virtual string sUnterordner
        {
            get
            {
                return _theDMSDocumentFields.OrdnerID;
            }
            set
            {
                _theDMSDocumentFields.OrdnerID = value;
            }
        }

        [XmlIgnore]
        public virtual string sPool
        {
            get
            {
                return _theDMSDocumentFields.PoolPath;
            }

            set
            {
                // The given pool is resolved to an absolute path before it is stored and before
                // the file number is looked up again in it.
                string __poolPath = _theFrameWork.theSelvoLioEnv.getAbsolutePoolPath(value);
                _theDMSDocumentFields.PoolPath = __poolPath;
                _theAktenInfo = CAktenInfo.getAktenInfo(_sAkteOhneDP, __poolPath);
                // Replaces the remembered raw file number with the number found in the new pool,
                // so later pool changes start from that number.
                _sAkteOhneDP = _theAktenInfo.sAktennummer;
                // Like sAkte, a pool change also empties sUnterordner.
                checkAktenIntegrity();
            }
        }

        public virtual string sPoolName
        {
            get
            {
                // Derived from the stored absolute pool path, not stored separately.
                return _theFrameWork.theSelvoLioEnv.getPoolNameOnly(this.sPool);
            }

            set
            {
                // Same lookup as the sPool setter, but without checkAktenIntegrity: the record's
                // Akte field and sUnterordner are left as they were.
                string __poolPath = _theFrameWork.theSelvoLioEnv.getAbsolutePoolPath(value);
                _theDMSDocumentFields.PoolPath = __poolPath;
                _theAktenInfo = CAktenInfo.getAktenInfo(_sAkteOhneDP, __poolPath);
                _sAkteOhneDP = _theAktenInfo.sAktennummer;
            }
        }

        public virtual string sRADatPathUsed
        {
            get
            {
                return _theFrameWork.theSelvoLioEnv.RADatPath;
            }
            set
            {
                _sLastUsedRADatPath = value;
            }
        }

        public virtual string sLastUsedRADatPath
        {
            get
            {
                return _sLastUsedRADatPath;
            }
        }

        public virtual string sExternalPoolPath
        {
            get
            {
                return "";
            }
            set
            {
                return;
            }
        }

        /// <summary>
        /// DKS-Prefix
        /// </summary>
        public virtual string sDKSWeg
        {
            get
            {
                return _theDMSDocumentFields.DKSVonAnObject.TheWeg.TheDisplayValue;
            }

            set
            {
                // Each DKS setter copies the current object, changes one part and assigns the copy
                // back through TheDKSObject, so the record always receives a new object.
                CDKSVonAnValue __dksObj = new CDKSVonAnValue(this.TheDKSObject);
                __dksObj.TheWeg.setValueAsString(value);
                this.TheDKSObject = __dksObj;
            }
        }

        /// <summary>
        /// DKS-Prefix
        /// </summary>
        public virtual string sDKSRichtung
        {
            get
            {
                return _theDMSDocumentFields.DKSVonAnObject.TheRichtung.TheDisplayValue;
            }

            set
            {
                CDKSVonAnValue __dksObj = new CDKSVonAnValue(this.TheDKSObject);
                __dksObj.TheRichtung.setValueAsString(value);
                this.TheDKSObject = __dksObj;
            }
        }

        /// <summary>
        /// DKS-Prefix
        /// </summary>
        public virtual string sDKSKuerzel
        {
            get
            {
                return _theDMSDocumentFields.DKSVonAnObject.TheKuerzel.TheDisplayValue;
            }

            set
            {
                // Setting a code also sets the direction: any code other than none makes it
                // Eingang, and none makes it Undefiniert. To keep a different direction, assign
                // sDKSRichtung after this setter.
                CDKSVonAnValue __dksObj = new CDKSVonAnValue(this.TheDKSObject);
                __dksObj.TheKuerzel.TheValue = value;
                if (!__dksObj.TheKuerzel.isNone)
                {
                    __dksObj.TheRichtung.TheValue = EingangAusgangModi.Eingang;
                }
                else
                {
                    __dksObj.TheRichtung.TheValue = EingangAusgangModi.Undefiniert;
                }
                this.TheDKSObject = __dksObj;
            }
        }

        [XmlIgnore, Browsable(false)]
        public virtual CDKSVonAnValue TheDKSObject
        {
            get
            {
                return _theDMSDocumentFields.DKSVonAnObject;
            }

            set
            {
                _theDMSDocumentFields.DKSVonAnObject = value;
            }
        }

        public virtual bool bSofortnachricht
        {
            get
            {
                return _theDMSDocumentFields.SendenAls_SofortNachricht;
            }
            set
            {
                _theDMSDocumentFields.SendenAls_SofortNachricht = value;
            }
        }

        public virtual bool ReceiptStamp
        {
            get
            {
                return _theDMSDocumentFields.Eingangsstempel;
            }
            set
            {
                _theDMSDocumentFields.Eingangsstempel = value;
            }
        }
        #endregion

        #region PROPERTIES für CDMSSignificantData (wird von WeitPost nicht unterstuetzt)
        /// <summary>
        /// nicht in DB
        /// </summary>
        public virtual System.DateTime dtFrist1 { get; set; }
        /// <summary>
        /// nicht in DB
        /// </summary>
        public virtual System.DateTime dtWV1 { get; set; }

        /// <summary>
        /// nicht in DB
        /// </summary>
        public virtual bool bDrucken { get; set; }
        /// <summary>
        /// nicht in DB
        /// </summary>
        public virtual bool bLoeschen { get; set; }
        /// <summary>
        /// nicht in DB
        /// </summary>
        public virtual long lOnlineRechnung { get; set; }

        /// <summary>
        /// nicht in DB
        /// </summary>
        public virtual bool bAktePoolPreset { get; set; }

        public virtual bool bAkteOk
        {
            get
            {
                // False both when no lookup has been made and when the lookup reports the number
                // as not valid.
                if (_theAktenInfo == null)
                {
                    return false;
                }
                else
                {
                    return _theAktenInfo.isValid;
                }
            }
        }

        public string sUnterordnerName
        {
            get
            {
                // Yields "" until a file number has been looked up or while no subfolder id is
                // set; otherwise the id is turned into a name by CUnterordner.
                if (_theAktenInfo == null || string.IsNullOrEmpty(this.sUnterordner))
                {
                    return "";
                }
                else
                {
                    return CUnterordner.getUOName(this.sUnterordner);
                }
            }
        }

        [XmlIgnore]
        public virtual DMSDocumentFields AsDMSDocumentFields
        {
            get
            {
                // The live record, not a copy: writes made through it skip the rules in this
                // class's setters, for example the EmpfaengerArt check.
                return _theDMSDocumentFields;
            }
        }

        [Browsable(false)]
        public virtual Selvolio.EAkte.Library.WF.Data.Document TheVerfNotizInfoDoc
        {
            get
            {
                // The workflow document is kept inside the record and reached through its own
                // accessors.
                return AsDMSDocumentFields._getWFDocObject();
            }
            set
            {
                AsDMSDocumentFields._setWFDocObject(value);
            }
        }

        [Browsable(false)]
        public virtual bool selectedForVerfuegung { get; set; }
        #endregion

        #region TEMP-PROPERTIES
        [Browsable(false)]
        public int TheRecordID
        {
            get
            {
                return _theDMSDocumentFields.RecordID;
            }
            set
            {
                _theDMSDocumentFields.RecordID = value;
            }
        }

        [Browsable(false)]
        public int TheParentRecordID
        {
            get
            {
                return _theDMSDocumentFields.ParentDocRecordID;
            }
            set
            {
                _theDMSDocumentFields.ParentDocRecordID = value;
            }
        }

        [Browsable(false)]
        public string DMSArchDateiname
        {
            get
            {
                return _theDMSDocumentFields.Dateiname;
            }
            set
            {
                _theDMSDocumentFields.Dateiname = value;
            }
        }
        #endregion Temp-properties

        #region Secure
        public bool IsMessageConfidential
        {
            get
            {
                return _theDMSDocumentFields.MarkedAsConfidential;
            }

            set
            {
                _theDMSDocumentFields.MarkedAsConfidential = value;
            }
        }
        #endregion

        #region Alt/Legacy
        private bool _bPosteingAusBetreffVorbelegt;
        [Browsable(false), XmlIgnore]
        public bool bPosteingAusBetreffVorbelegt
        {
            get
            {
                return _bPosteingAusBetreffVorbelegt;
            }

            set
            {
                _bPosteingAusBetreffVorbelegt = value;
            }
        }

        [XmlIgnore]
        public DMSDocumentFields.DokumentBearbeitungStati DMSDokStatus
        {
            get
            {
                // Only stored values from 0 to 4 are cast to the enum. Any other value, for
                // example 7 or -1, reads as the enum's default. Use iDMSDokStatus for the raw
                // number.
                if (this.AsDMSDocumentFields.BearbeitungStatus >= 0 &&
                    this.AsDMSDocumentFields.BearbeitungStatus <= 4)
                {
                    return (DMSDocumentFields.DokumentBearbeitungStati)this.AsDMSDocumentFields.BearbeitungStatus;
                }
                else
                {
                    return default(DMSDocumentFields.DokumentBearbeitungStati);
                }
            }
            set
            {
                this.AsDMSDocumentFields.BearbeitungStatus = (int)value;
            }
        }

        [Browsable(true)]
        public int iDMSDokStatus
        {
            // Raw access to the same status number, with no range check either way.
            get { return this.AsDMSDocumentFields.BearbeitungStatus; }
            set { this.AsDMSDocumentFields.BearbeitungStatus = value; }
        }

        public int iDMSDokBearbeiter
        {
            get { return this.AsDMSDocumentFields.DocumentOwner; }
            set
            {
                // The owner is looked up by user number. A known user sets both the owner number
                // and the cached short code.
                IRABenutzer __info = _theFrameWork.theSelvoLioEnv.getRABenutzerInfos().getBenutzerInfo(value);
                if (__info != null)
                {
                    this.AsDMSDocumentFields.DocumentOwner = (short)__info.Benutzernummer;
                    _sDMSDokBearbeiterKuerzel = __info.BenutzerKuerzel;
                }
                else if (value == 0)
                {
                    this.AsDMSDocumentFields.DocumentOwner = (short)value;
                    _sDMSDokBearbeiterKuerzel = "Z";
                }
            }
        }

        [XmlIgnore]
        public string sDMSDokBearbeiter
        {
            get { return _sDMSDokBearbeiterKuerzel; }
            set
            {
                // Unlike iDMSDokBearbeiter, this setter empties the cached code first: an unknown
                // code other than "0" leaves the owner number as it was but the code empty.
                _sDMSDokBearbeiterKuerzel = "";
                IRABenutzer __info = _theFrameWork.theSelvoLioEnv.getRABenutzerInfos().getBenInfoByKuerzel(value);
                if (__info != null)
                {
                    this.AsDMSDocumentFields.DocumentOwner = (short)__info.Benutzernummer;
                    _sDMSDokBearbeiterKuerzel = __info.BenutzerKuerzel;
                }
                else if (value == "0")
                {
                    this.AsDMSDocumentFields.DocumentOwner = 0;
                    _sDMSDokBearbeiterKuerzel = "Z";
                }
            }
        }

        #endregion
        #region INTERNAL-ATTRIBUTES (unwichtig für WF, WebModel)

        /// <summary>
        /// One framework instance is shared by all documents and created when the type is first
        /// used; pool paths, user lookups and error logging go through it.
        /// </summary>
        protected static CEPFFrameWork _theFrameWork = CEPFFrameWork.getInstance();

        #endregion

        protected CDMSSignificantData(string sFilePath)
        {
            // The path is wrapped in a new CEPFFile, and init then fills the record from it.
            _theFile = new CEPFFile(sFilePath);

            init();
        }

        protected CDMSSignificantData(CEPFFile epfFile)
        {
            this._theFile = epfFile;
            init();
        }

        /// <summary>
        /// Builds a document without a file: the legacy info file is not read, and SourceModule,
        /// EmpfaengerArt and the file names are not set here, unlike init.
        /// </summary>
        protected CDMSSignificantData()
        {
            _sLastUsedRADatPath = "";
            _sDMSDokBearbeiterKuerzel = "";
            _theDMSDocumentFields = new DMSDocumentFields();
            _sAkteOhneDP = string.Empty;
            _theFile = new CEPFFile();

            initPropDesc();
            #region INITDATA

            // The record starts as incoming, with the receipt date set to the current time.
            _theDMSDocumentFields.EingangAusgangModus = EingangAusgangModi.Eingang;
            _theDMSDocumentFields.Eingangsdatum = DateTime.Now;
            // The receipt stamp flag is assigned only when runtime setting 283 contains the marker
            // checked here; otherwise it keeps the record's own value.
            if (RARuntime.Instance.get_RADat(283).Contains("#45044"))
            {
                _theDMSDocumentFields.Eingangsstempel = shouldSetReceipientStamp();
            }
            #endregion
        }

        /// <summary>
        /// Computed once and then shared by every instance through this static field.
        /// </summary>
        private static bool? _shouldSetReceipientStamp = null;
        private static bool shouldSetReceipientStamp()
        {
            if (!_shouldSetReceipientStamp.HasValue)
            {
                _shouldSetReceipientStamp = false;
            }
            return _shouldSetReceipientStamp.Value;
        }

        private void init()
        {
            initPropDesc();

            // Both file names in the record start from the wrapped file's path.
            this._theDMSDocumentFields.DateinameOrg = this._theDMSDocumentFields.Dateiname = _theFile.sFilePath;
            this._theDMSDocumentFields.SourceModule = SourceModule.EingangDMSCore;
            // Undefiniert is set before the legacy data is read, so a sender found there can
            // promote it to Absendend through the sAbsender setter.
            this._theDMSDocumentFields.EmpfaengerArt = EmpfaengerArt.Undefiniert;
            this._theDMSDocumentFields.EingangAusgangModus = EingangAusgangModi.Eingang;

            // Legacy values are applied after the defaults above, so any value they assign
            // replaces a default.
            this.initDataFromEPF_VB6();

            // The receipt date is set after the legacy read, so the date always reflects when the
            // object was built.
            _theDMSDocumentFields.Eingangsdatum = DateTime.Now;
            if (RARuntime.Instance.get_RADat(283).Contains("#45044"))
            {
                _theDMSDocumentFields.Eingangsstempel = shouldSetReceipientStamp();
            }
        }

        private void initDataFromEPF_VB6()
        {
            try
            {
                // A file that can deserialize carries its own data, so the legacy info file is not
                // consulted and the defaults stay.
                if (this._theFile.CanDeserialize)
                {
                    // no need to serialize VB6-Data
                    return;
                }

                string __value;

                CEPF_I_InfoDat __oInfodat = new CEPF_I_InfoDat(this._theFile.sOldEPFInfoDatFile);

                #region INITDATA
                // Each key is read with the property's current value as the second argument. Pool
                // is read first because the file-number lookup below depends on it.
                __value = __oInfodat.getValue("DP", this.sPool);
                this.sPool = _theFrameWork.theSelvoLioEnv.getAbsolutePoolPath(__value);
                // The file number is read before the subfolder because assigning it empties
                // sUnterordner.
                this.sAkte = __oInfodat.getValue("AKTE", this.sAkte);
                this.sUnterordner = __oInfodat.getValue("UO", this.sUnterordner);
                this.sPosteing = __oInfodat.getValue("Postkorb", this.sPosteing);
                this.iDMSDokStatus = (int)__oInfodat.getValue("DokStatus", (long)this.iDMSDokStatus);
                this.sRubrik = __oInfodat.getValue("Rubrik", this.sRubrik);
                this.sSchlagW = __oInfodat.getValue("Schlagwort", this.sSchlagW);
                this.sBemerkung = __oInfodat.getValue("Bemerkung", this.sBemerkung);
                // Read before any receiver kind is set, so a non-empty sender moves EmpfaengerArt
                // from Undefiniert to Absendend.
                this.sAbsender = __oInfodat.getValue("Absender", this.sAbsender);
                // Both receiver keys write the same record field; EmpfaengerName is read second
                // and gets the address value as its second argument.
                this.sRAEPost_EmpfAdresse = __oInfodat.getValue("EmpfaengerAddr", this.sRAEPost_EmpfAdresse);
                this.sRAEPost_EmpfName = __oInfodat.getValue("EmpfaengerName", this.sRAEPost_EmpfName);
                this.bPosteingAusBetreffVorbelegt = __oInfodat.getValue("PosteingAusBetreffVorbelegt", this.bPosteingAusBetreffVorbelegt);
                // The DKS text is parsed into the current DKS object in place rather than through
                // the copying DKS setters.
                this.TheDKSObject.setValueAsString(__oInfodat.getValue("DKSVonAn", ""));
                __value = __oInfodat.getValue("Datum", "");
                if (!string.IsNullOrEmpty(__value))
                {
                    DateTime __dat;
                    // If the text does not parse, TryParse leaves DateTime.MinValue in __dat, and
                    // that value is stored as the document date.
                    DateTime.TryParse(__value, out __dat);
                    this.dtDatum = __dat;
                }
                #endregion

            }
            catch (Exception exc)
            {
                // An exception stops the import at that step: values read earlier stay set, later
                // ones keep their defaults, and the error is only logged.
                _theFrameWork.logErr(this, exc);
            }
        }

        private static CEPFDocPropDesc _staticDocPropDesc = null;
        protected virtual void initPropDesc()
        {
            // The descriptor is built from the first instance created and then reused by every
            // later instance and by getPropDesc.
            if (_staticDocPropDesc != null)
            {
                return;
            }
            _staticDocPropDesc = new CEPFDocPropDesc(this);
        }

        private void checkAktenIntegrity()
        {
            // The record receives its own copy of the looked-up file number, built by the
            // Aktennummer constructor.
            this._theDMSDocumentFields.Akte = new galvolin.bu.dms.Data.Aktennummer(this._theAktenInfo.AktenNr);
            // Clearing the subfolder keeps a subfolder id chosen for the previous file number from
            // carrying over to the new one.
            this.sUnterordner = "";
        }


        #region FUNCTIONS
        public virtual CEPFFile getFileObject()
        {
            // Returns the wrapped file itself, so changes to it also change sFullpath and the name
            // properties.
            return _theFile;
        }

        public virtual CAktenInfo getAktenInfo()
        {
            return this._theAktenInfo;
        }


        /// <summary>
        /// DMS-Arbeitszeit und DMS-Desktop
        /// </summary>
        public void copyDMSAttrFrom(CDMSSignificantData dmsDoc)
        {
            try
            {
                // Nothing is copied when this document's pool and file number were preset, or when
                // there is no source.
                if (!this.bAktePoolPreset && dmsDoc != null)
                {
                    // Same order as the legacy import: pool, then file number, then subfolder.
                    // Both of the first two setters empty the subfolder, so it has to be copied
                    // last.
                    this.sPool = dmsDoc.sPool;
                    this.sAkte = dmsDoc.sAkte;
                    this.sPosteing = dmsDoc.sPosteing;
                    this.sUnterordner = dmsDoc.sUnterordner;
                    this.bDrucken = dmsDoc.bDrucken;
                    this.bLoeschen = dmsDoc.bLoeschen;
                    this.bSofortnachricht = dmsDoc.bSofortnachricht;
                }
            }
            catch (Exception)
            {
            }
        }
        #endregion

        #region TOPICS FOR PROPERTY-DESCRIPTION HELPER
        public virtual CPropDesc getPropDesc<T>(Expression<Func<T>> prop)
        {
            // Uses the shared descriptor built by the first instance's initPropDesc.
            return _staticDocPropDesc.getPropDesc(prop);
        }
        #endregion
    }
}
