''' <summary>
''' Klasse zur Entgegennahme einer Sammlung von Kenndaten für eine Adresse
''' </summary>        
Public Class colSuchNachnamenEx
    Inherits List(Of clsAdrInfo)

    ''' <summary>
    ''' Empty constructor; every property keeps its type default until it is set.
    ''' </summary>
    Public Sub New()

    End Sub
End Class

''' <summary>
''' Plain record for one address hit. Each property stores and returns a value with no checks,
''' trimming or conversion.
''' </summary>
Public Class clsAdrInfo

    ''' <summary>
    ''' Free text entry for the hit, stored exactly as assigned.
    ''' </summary>
    Private m_sStringEintrag As String
    Public Property sStringEintrag() As String
        Get
            sStringEintrag = m_sStringEintrag
        End Get
        Set(ByVal Value As String)
            m_sStringEintrag = Value
        End Set
    End Property
    ''' <summary>
    ''' Declared before its backing field, which has no effect in a class; the value is a String,
    ''' not a number.
    ''' </summary>
    Public Property sIndexAnsprechpartner() As String
        Get
            sIndexAnsprechpartner = m_sIndexAnsprechpartner
        End Get
        Set(ByVal Value As String)
            m_sIndexAnsprechpartner = Value
        End Set
    End Property
    Private m_sIndexAnsprechpartner As String
    Private m_bAnsprechpartner As Boolean
    ''' <summary>
    ''' A separate flag that nothing here ties to sAnsprechpartner or sIndexAnsprechpartner, so
    ''' callers keep them consistent.
    ''' </summary>
    Public Property bAnsprechpartner() As Boolean
        Get
            bAnsprechpartner = m_bAnsprechpartner
        End Get
        Set(ByVal Value As Boolean)
            m_bAnsprechpartner = Value
        End Set
    End Property

    ''' <summary>
    ''' The long pool name is stored independently of sDatenpoolbezeichnung; neither is derived from
    ''' the other.
    ''' </summary>
    Private m_sDatenpoolbezeichnung_lang As String
    Public Property sDatenpoolbezeichnung_lang() As String
        Get
            sDatenpoolbezeichnung_lang = m_sDatenpoolbezeichnung_lang
        End Get
        Set(ByVal Value As String)
            m_sDatenpoolbezeichnung_lang = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a String, so no date format is enforced and any text, including empty, is kept as
    ''' given.
    ''' </summary>
    Private m_sGebDat As String
    Public Property sGebDat() As String
        Get
            sGebDat = m_sGebDat
        End Get
        Set(ByVal Value As String)
            m_sGebDat = Value
        End Set
    End Property

    Private m_sMobil As String
    Public Property sMobil() As String
        Get
            sMobil = m_sMobil
        End Get
        Set(ByVal Value As String)
            m_sMobil = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by callers; this class never compares it with the pool names.
    ''' </summary>
    Private m_bAktuellerDatenpool As Boolean
    Public Property bAktuellerDatenpool() As Boolean
        Get
            bAktuellerDatenpool = m_bAktuellerDatenpool
        End Get
        Set(ByVal Value As Boolean)
            m_bAktuellerDatenpool = Value
        End Set
    End Property

    Private m_sDatenpoolbezeichnung As String
    Public Property sDatenpoolbezeichnung() As String
        Get
            sDatenpoolbezeichnung = m_sDatenpoolbezeichnung
        End Get
        Set(ByVal Value As String)
            m_sDatenpoolbezeichnung = Value
        End Set
    End Property

    Private m_sEMail As String
    Public Property sEMail() As String
        Get
            sEMail = m_sEMail
        End Get
        Set(ByVal Value As String)
            m_sEMail = Value
        End Set
    End Property

    Private m_sTelefax As String
    Public Property sTelefax() As String
        Get
            sTelefax = m_sTelefax
        End Get
        Set(ByVal Value As String)
            m_sTelefax = Value
        End Set
    End Property

    Private m_sTelefon2 As String
    Public Property sTelefon2() As String
        Get
            sTelefon2 = m_sTelefon2
        End Get
        Set(ByVal Value As String)
            m_sTelefon2 = Value
        End Set
    End Property

    Private m_sTelefon1 As String
    ''' <summary>
    ''' Phone numbers, like fax and mobile, are kept as entered, without formatting.
    ''' </summary>
    Public Property sTelefon1() As String
        Get
            sTelefon1 = m_sTelefon1
        End Get
        Set(ByVal Value As String)
            m_sTelefon1 = Value
        End Set
    End Property


    Private m_sAdresszusatz As String
    Public Property sAdresszusatz() As String
        Get
            sAdresszusatz = m_sAdresszusatz
        End Get
        Set(ByVal Value As String)
            m_sAdresszusatz = Value
        End Set
    End Property

    Private m_sSelektionskennzeichen As String
    Public Property sSelektionskennzeichen() As String
        Get
            sSelektionskennzeichen = m_sSelektionskennzeichen
        End Get
        Set(ByVal Value As String)
            m_sSelektionskennzeichen = Value
        End Set
    End Property

    Private m_sStraße As String
    Public Property sStraße() As String
        Get
            sStraße = m_sStraße
        End Get
        Set(ByVal Value As String)
            m_sStraße = Value
        End Set
    End Property

    Private m_sOrt As String
    Public Property sOrt() As String
        Get
            sOrt = m_sOrt
        End Get
        Set(ByVal Value As String)
            m_sOrt = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a String, so leading zeros survive, which an Integer would drop.
    ''' </summary>
    Private m_sPostleitzahl As String
    Public Property sPostleitzahl() As String
        Get
            sPostleitzahl = m_sPostleitzahl
        End Get
        Set(ByVal Value As String)
            m_sPostleitzahl = Value
        End Set
    End Property


    Private m_sVorname As String
    Public Property sVorname() As String
        Get
            sVorname = m_sVorname
        End Get
        Set(ByVal Value As String)
            m_sVorname = Value
        End Set
    End Property

    Private m_sNachname As String
    Public Property sNachname() As String
        Get
            sNachname = m_sNachname
        End Get
        Set(ByVal Value As String)
            m_sNachname = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0, so an unset address number cannot be told apart from 0.
    ''' </summary>
    Private m_lAdressnummer As Integer
    Public Property lAdressnummer() As Integer
        Get
            lAdressnummer = m_lAdressnummer
        End Get
        Set(ByVal Value As Integer)
            m_lAdressnummer = Value
        End Set
    End Property

    Private m_sTabelleEintrag As String
    Public Property sTabelleEintrag() As String
        Get
            sTabelleEintrag = m_sTabelleEintrag
        End Get
        Set(ByVal Value As String)
            m_sTabelleEintrag = Value
        End Set
    End Property

    ''' <summary>
    ''' A public field rather than a property, so code that reflects over properties, such as data
    ''' binding, does not see it. It is separate from sTabelleEintrag.
    ''' </summary>
    Public sTabellenEintragNeu As String

    ''' <summary>
    ''' Backing fields for sGerichtskennzahl and sAnsprechpartner are declared away from their
    ''' properties; both start as Nothing.
    ''' </summary>
    Private m_sgerichtskennzahl As String

    Private m_sAnsprechpartner As String


    Public Sub New()

    End Sub
    Public Property sGerichtskennzahl() As String
        Get
            sGerichtskennzahl = m_sgerichtskennzahl
        End Get
        Set(ByVal Value As String)
            m_sgerichtskennzahl = Value
        End Set
    End Property
    Private m_sVertreter As String
    Public Property sVertreter() As String
        Get
            sVertreter = m_sVertreter

        End Get
        Set(ByVal Value As String)
            m_sVertreter = Value
        End Set
    End Property

    Public Property sAnsprechpartner() As String
        Get
            sAnsprechpartner = m_sAnsprechpartner
        End Get
        Set(ByVal Value As String)
            m_sAnsprechpartner = Value
        End Set
    End Property


    ''' <summary>
    ''' Starts as an empty string, unlike the other string fields, which start as Nothing, so its
    ''' Length can be read before any assignment.
    ''' </summary>
    Private msKennzeichen2 As String = String.Empty

    Public Property sKennzeichen2() As String
        Get
            Return Me.msKennzeichen2
        End Get
        Set(ByVal Value As String)
            Me.msKennzeichen2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Same empty-string default as sKennzeichen2, so it is never Nothing unless a caller assigns
    ''' Nothing.
    ''' </summary>
    Private msKennzeichen3 As String = String.Empty

    Public Property sKennzeichen3() As String
        Get
            Return Me.msKennzeichen3
        End Get
        Set(ByVal Value As String)
            Me.msKennzeichen3 = Value
        End Set
    End Property
End Class
