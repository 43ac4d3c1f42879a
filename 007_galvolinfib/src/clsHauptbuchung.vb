' Holds the data for one posting: a clsHauptbuchung carries header values and a list of
' clsTeilBuchung, and each clsTeilBuchung carries a list of OPBuchSatz records. Both lists are
' created in the constructors, and the New... properties append to them. clsHebegebühr,
' clsZVBuchung and clsKostenzinsen are plain value holders hung off the header. clsBWAroutinen
' builds KontenZuordnung lists from KontenFunktionen for the BWA and E/Ü types and from a
' fixed-width pool file, passing one list through successive calls. It also prepares an OleDb
' connection to a database file for Fill_Data.
Imports System.Xml.Serialization
Imports System.ComponentModel

''' <summary>
''' Header of a posting. Scalar properties are plain get/set, except Hebegebuehr, Kostenzinsen,
''' sZVKennzeichen and sZusatztext, whose getters replace Nothing before returning.
''' </summary>
Public Class clsHauptbuchung

#Region "Properties und Variablen"
    ''' <summary>
    ''' Created empty in the constructor. It must not be Nothing when NewTeilBuchung is read or set,
    ''' because both call Add on it directly.
    ''' </summary>
    Private m_listTeilbuchungen As List(Of clsTeilBuchung)
    Private m_dtBuchungsDatum As Date
    Private m_sBuchungsText As String
    Private m_sZusatztext As String
    Private m_sBelegnummer As String
    Private m_lFinanzKonto As Integer
    Private m_cGesamtBetrag As Decimal
    Private m_bGesamtbetragVerteilt As Boolean
    Private m_cGesamtBetragAkte As Decimal
    Private m_dtErfassungsDatum As Date
    Private m_sDiktatzeichen As String
    Private m_sAktenBuchungsArt As String
    Private m_sBerechtigung As String
    Private m_sZVKennzeichen As String
    Private m_ID As Integer
    Private m_bSoziengebucht As Boolean
    Private m_Kostenzinsen As clsKostenzinsen
    Private m_cAenderstandAuslagen As Decimal
    Private m_cAenderstandGebuehren As Decimal
    Private m_cAenderstandFremdgeld As Decimal
    Private m_cAenderstandVorschussrechnung As Decimal
    ''' <summary>
    ''' Assigned once per instance by setGuid from the constructor. Guid has no setter, and
    ''' XmlSerializer skips read-only properties, so a deserialized instance gets a fresh value
    ''' instead of the stored one.
    ''' </summary>
    Private m_GUID As System.Guid
    Private m_SammelAbrechnungZH As Boolean
    Private m_Hebegebuehr As clsHebegebühr
    Private m_HebegebuehrBerechnen As Boolean
    Private m_ZVbuchen As Boolean
    Private m_ZVBuchung As clsZVBuchung

#End Region

    Property SammelAbrechnungZH As Boolean
        Get
            Return m_SammelAbrechnungZH
        End Get
        Set(ByVal value As Boolean)
            m_SammelAbrechnungZH = value
        End Set
    End Property

    ''' <summary>
    ''' Lazily created, so the getter never returns Nothing, even after Nothing was assigned.
    ''' Reading it, including during XML serialization, leaves an empty clsHebegebühr in place.
    ''' </summary>
    Property Hebegebuehr As clsHebegebühr
        Get
            If m_Hebegebuehr Is Nothing Then
                m_Hebegebuehr = New clsHebegebühr
            End If
            Return m_Hebegebuehr
        End Get
        Set(ByVal value As clsHebegebühr)
            m_Hebegebuehr = value
        End Set
    End Property

    Property HebegebuehrBerechnen As Boolean
        Get
            Return m_HebegebuehrBerechnen
        End Get
        Set(ByVal value As Boolean)
            m_HebegebuehrBerechnen = value
        End Set
    End Property

    Property bZVbuchen As Boolean
        Get
            Return m_ZVbuchen
        End Get
        Set(ByVal value As Boolean)
            m_ZVbuchen = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike Hebegebuehr and Kostenzinsen, this getter does not create an instance, so callers
    ''' must expect Nothing until one is assigned.
    ''' </summary>
    Property ZVBuchung As clsZVBuchung
        Get
            Return m_ZVBuchung
        End Get
        Set(ByVal value As clsZVBuchung)
            m_ZVBuchung = value
        End Set
    End Property

    Property bSoziengebucht As Boolean
        Get
            Return m_bSoziengebucht
        End Get
        Set(ByVal value As Boolean)
            m_bSoziengebucht = value
        End Set
    End Property
#Region "Buchungsart "

    ''' <summary>
    ''' Values 0 to 2, with bsKeinStorno as the default of a new field.
    ''' </summary>
    Public Enum eStornoAssistentOP
        bsKeinStorno = 0
        bsStorniere = 1
        bsAktiviere = 2
    End Enum
    ''' <summary>
    ''' Public fields without initialization. BuchungsArt starts at the enum's zero value and
    ''' StornoAssistentOP starts at bsKeinStorno.
    ''' </summary>
    Public BuchungsArt As clsFunktionen.eBuchungsArt
    Public StornoAssistentOP As eStornoAssistentOP


    ''' <summary>
    ''' Classifies by the first two characters after trimming; Left$ returns the whole string when
    ''' it is shorter. Trim$ turns Nothing into an empty string, so Nothing falls through to
    ''' baSonstiges. Example: "  90 Vorschuss" trims to "90 Vorschuss" and takes "90", giving
    ''' baVorschuss. A lone "9" gives "9" and matches no case, giving baSonstiges.
    ''' </summary>
    Public Shared Function Get_BuchungsartID(ByVal sBuchart As String) As clsFunktionen.eBuchungsArt
        Select Case Left$(Trim$(sBuchart), 2)
            ' Select Case compares plain strings, so "*" here is a literal character that must
            ' appear in the input, not a wildcard.
            Case "0g", "1g", "4g", "R*", "2*"   'inkl. Rückzahlung, Haftpflichtbuchung
                Return clsFunktionen.eBuchungsArt.baZahlung
            Case "60"   'Gebühren
                Return clsFunktionen.eBuchungsArt.baGebuehrenrueckzahlung
            ' The last two cases are "&" followed by one of two specific single characters built
            ' with Chr.
            Case "80", "9R", "8m", "&" & Chr(253), "&" & Chr(254)
                Return clsFunktionen.eBuchungsArt.baSollstellung
            Case "1S", "9S" 'Gebühr Einzahlung, Auszahlung
                Return clsFunktionen.eBuchungsArt.baGutschrift
            Case "90"   'Vorschuss Einzahlung
                Return clsFunktionen.eBuchungsArt.baVorschuss
            Case Else
                Return clsFunktionen.eBuchungsArt.baSonstiges
        End Select
    End Function

#End Region


#Region "Properties einer Hauptbuchung"
    Property ID As Integer
        Get
            Return m_ID
        End Get
        Set(Value As Integer)
            m_ID = Value
        End Set
    End Property
    Property sBerechtigung As String
        Get
            Return m_sBerechtigung
        End Get
        Set(Value As String)
            m_sBerechtigung = Value
        End Set
    End Property
    Property sAktenBuchungsArt As String
        Get
            Return m_sAktenBuchungsArt
        End Get
        Set(Value As String)
            m_sAktenBuchungsArt = Value
        End Set
    End Property
    Property sDiktatzeichen As String
        Get
            Return m_sDiktatzeichen
        End Get
        Set(Value As String)
            m_sDiktatzeichen = Value
        End Set
    End Property
    ''' <summary>
    ''' Friend, so XmlSerializer does not write or read it. It survives only in memory.
    ''' </summary>
    Friend Property dtErfassungsDatum As Date
        Get
            Return m_dtErfassungsDatum
        End Get
        Set(Value As Date)
            m_dtErfassungsDatum = Value
        End Set
    End Property

    Property cGesamtBetrag As Decimal
        Get
            Return m_cGesamtBetrag
        End Get
        Set(Value As Decimal)
            m_cGesamtBetrag = Value
        End Set
    End Property

    Property bGesamtbetragVerteilt As Boolean
        Get
            Return m_bGesamtbetragVerteilt
        End Get
        Set(Value As Boolean)
            m_bGesamtbetragVerteilt = Value
        End Set
    End Property

    Property cGesamtBetragAkte As Decimal
        Get
            Return m_cGesamtBetragAkte
        End Get
        Set(Value As Decimal)
            m_cGesamtBetragAkte = Value
        End Set
    End Property

    Property lFinanzKonto As Integer
        Get
            Return m_lFinanzKonto
        End Get
        Set(Value As Integer)
            m_lFinanzKonto = Value
        End Set
    End Property
    Property sBelegnummer As String
        Get
            Return m_sBelegnummer
        End Get
        Set(Value As String)
            m_sBelegnummer = Value
        End Set
    End Property
    Property sBuchungsText As String
        Get
            Return m_sBuchungsText
        End Get
        Set(Value As String)
            m_sBuchungsText = Value
        End Set
    End Property
    Property dtBuchungsDatum As Date
        Get
            Return m_dtBuchungsDatum
        End Get
        Set(Value As Date)
            m_dtBuchungsDatum = Value
        End Set
    End Property
    ''' <summary>
    ''' Nothing is replaced by an empty string and stored, so later reads also see String.Empty.
    ''' </summary>
    Public Property sZVKennzeichen() As String
        Get
            If m_sZVKennzeichen Is Nothing Then
                m_sZVKennzeichen = String.Empty
            End If

            Return m_sZVKennzeichen
        End Get
        Set(ByVal value As String)
            m_sZVKennzeichen = value
        End Set
    End Property
    Property listTeilbuchungen As List(Of clsTeilBuchung)
        Get
            Return m_listTeilbuchungen
        End Get
        Set(Value As List(Of clsTeilBuchung))
            m_listTeilbuchungen = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter trims, but the field keeps the raw value. Example: assigning "  Text " stores it
    ''' unchanged and every read returns "Text".
    ''' </summary>
    Property sZusatztext As String
        Get
            If m_sZusatztext Is Nothing Then
                m_sZusatztext = String.Empty
            End If
            Return m_sZusatztext.Trim
        End Get
        Set(Value As String)
            m_sZusatztext = Value
        End Set
    End Property

    Public Property Kostenzinsen() As clsKostenzinsen
        Get
            If m_Kostenzinsen Is Nothing Then
                m_Kostenzinsen = New clsKostenzinsen
            End If
            Return m_Kostenzinsen
        End Get
        Set(value As clsKostenzinsen)
            m_Kostenzinsen = value
        End Set
    End Property
    Public Property cAenderstandVorschussrechnung As Decimal
        Get
            Return m_cAenderstandVorschussrechnung
        End Get
        Set(value As Decimal)
            m_cAenderstandVorschussrechnung = value
        End Set
    End Property
    Public Property cAenderstandFremdgeld As Decimal
        Get
            Return m_cAenderstandFremdgeld
        End Get
        Set(value As Decimal)
            m_cAenderstandFremdgeld = value
        End Set
    End Property
    Public Property cAenderstandGebuehren As Decimal
        Get
            Return m_cAenderstandGebuehren
        End Get
        Set(value As Decimal)
            m_cAenderstandGebuehren = value
        End Set
    End Property
    Public Property cAenderstandAuslagen As Decimal
        Get
            Return m_cAenderstandAuslagen
        End Get
        Set(value As Decimal)
            m_cAenderstandAuslagen = value
        End Set
    End Property
    ''' <summary>
    ''' Read-only; the value comes only from setGuid.
    ''' </summary>
    Public ReadOnly Property Guid As Guid
        Get
            Return m_GUID
        End Get
    End Property

#End Region
    ''' <summary>
    ''' Reading has a side effect: each Get creates a new empty clsTeilBuchung, appends it, and
    ''' returns it, so reading twice adds two entries. The Set path appends rather than replaces.
    ''' XmlIgnore keeps the serializer from touching it, since reading it would add entries.
    ''' </summary>
    <XmlIgnore()>
    Public Property NewTeilBuchung As clsTeilBuchung
        Get
            Dim ob As New clsTeilBuchung

            m_listTeilbuchungen.Add(ob)

            ' The item just added is the last one, so this returns the same object as ob.
            Return m_listTeilbuchungen.Item(m_listTeilbuchungen.Count - 1)

        End Get
        Set(Value As clsTeilBuchung)
            m_listTeilbuchungen.Add(Value)

        End Set

    End Property

    ''' <summary>
    ''' Only fills an empty Guid. The constructor first sets m_GUID to Nothing, which is Guid.Empty,
    ''' so every new instance receives a new value here.
    ''' </summary>
    Private Sub setGuid()
        If m_GUID = System.Guid.Empty Then
            m_GUID = System.Guid.NewGuid
        End If
    End Sub
    ''' <summary>
    ''' Implicit values: Ohne = 0, DM = 1, EURO = 2.
    ''' </summary>
    Public Enum eWaehrung
        Ohne
        DM
        EURO
    End Enum

    <DefaultValue(0)>
    Public Property Waehrung As eWaehrung

    ''' <summary>
    ''' Sets the string fields to empty so their getters do not return Nothing before assignment. It
    ''' then assigns the Guid and creates the list that NewTeilBuchung appends to. The list is first
    ''' set to Nothing and only created at the end, so it exists once construction finishes.
    ''' </summary>
    Public Sub New()
        m_listTeilbuchungen = Nothing
        m_sBuchungsText = String.Empty
        m_sZusatztext = String.Empty
        m_sBelegnummer = String.Empty
        m_bGesamtbetragVerteilt = False
        m_sDiktatzeichen = String.Empty
        m_sAktenBuchungsArt = String.Empty
        m_sBerechtigung = String.Empty
        m_GUID = Nothing
        m_ZVbuchen = False
        Me.Waehrung = eWaehrung.Ohne
        setGuid()

        m_listTeilbuchungen = New List(Of clsTeilBuchung)
    End Sub


End Class

''' <summary>
''' One line of a posting with its amounts, file number and open-item records. Each instance owns
''' its own OPBuchSatz list, created in the constructor.
''' </summary>
Public Class clsTeilBuchung

#Region "Properties und Variablen"
    Private m_sGegenAktennummerBeiUmbuchung As String
    Private m_sAktennummer As String
    Private m_lSachKonto As Integer
    Private m_dAktennummer As Double
    Private m_sRechnungsnummer As String
    Private m_cEinnahmen As Decimal
    Private m_cAusgaben As Decimal
    Private m_cAuslagen As Decimal
    Private m_cGebuehren As Decimal
    Private m_cFremdgeld As Decimal
    Private m_cVorschussrechnung As Decimal
    Private m_cGerichtskostenvorschuss As Decimal
    Private m_sSachbearbeiter As String
    Private m_cMwstSatz As Decimal
    Private m_cMwstSatzHonorarauslagenJournal As Decimal
    Private m_cMwstBetrag As Decimal
    Private m_cHonorarauslagen As Decimal
    ''' <summary>
    ''' Created in the constructor. Both NewOPBuchung variants call Add on it, so it must not be set
    ''' to Nothing while they are in use.
    ''' </summary>
    Private m_listOPBuchungen As List(Of galvolin.fib.OPliste.OPBuchSatz)
    Private m_lID_TeilBuchung As Integer
    Private m_bKontoabgleich As Boolean
    Private m_bZM As Boolean

#End Region
    ''' <summary>
    ''' Starts as an empty array, not Nothing, so callers can take Length or loop without a null
    ''' check.
    ''' </summary>
    Property iDMSDocumentIDs As Integer()
    ''' <summary>
    ''' Friend, like dAktennummer, so XmlSerializer ignores it.
    ''' </summary>
    Friend Property lID_TeilBuchung As Integer
        Get
            Return m_lID_TeilBuchung
        End Get
        Set(Value As Integer)
            m_lID_TeilBuchung = Value
        End Set
    End Property
    Property bKontoabgleich As Boolean
        Get
            Return m_bKontoabgleich
        End Get
        Set(Value As Boolean)
            m_bKontoabgleich = Value
        End Set
    End Property
    Property cHonorarauslagen As Decimal
        Get
            Return m_cHonorarauslagen
        End Get
        Set(Value As Decimal)
            m_cHonorarauslagen = Value
        End Set
    End Property
    Property cMwstBetrag As Decimal
        Get
            Return m_cMwstBetrag
        End Get
        Set(Value As Decimal)
            m_cMwstBetrag = Value
        End Set
    End Property
    Property cMwstSatzHonorarauslagenJournal As Decimal
        Get
            Return m_cMwstSatzHonorarauslagenJournal
        End Get
        Set(Value As Decimal)
            m_cMwstSatzHonorarauslagenJournal = Value
        End Set
    End Property
    Property cMwstSatz As Decimal
        Get
            Return m_cMwstSatz
        End Get
        Set(Value As Decimal)
            m_cMwstSatz = Value
        End Set
    End Property
    Property sSachbearbeiter As String
        Get
            Return m_sSachbearbeiter
        End Get
        Set(Value As String)
            m_sSachbearbeiter = Value
        End Set
    End Property

    Property cGerichtskostenvorschuss As Decimal
        Get
            Return m_cGerichtskostenvorschuss
        End Get
        Set(Value As Decimal)
            m_cGerichtskostenvorschuss = Value
        End Set
    End Property

    Property cVorschussrechnung As Decimal
        Get
            Return m_cVorschussrechnung
        End Get
        Set(Value As Decimal)
            m_cVorschussrechnung = Value
        End Set
    End Property
    Property cFremdgeld As Decimal
        Get
            Return m_cFremdgeld
        End Get
        Set(Value As Decimal)
            m_cFremdgeld = Value
        End Set
    End Property
    Property cGebuehren As Decimal
        Get
            Return m_cGebuehren
        End Get
        Set(Value As Decimal)
            m_cGebuehren = Value
        End Set
    End Property
    Property cAuslagen As Decimal
        Get
            Return m_cAuslagen
        End Get
        Set(Value As Decimal)
            m_cAuslagen = Value
        End Set
    End Property
    Property cAusgaben As Decimal
        Get
            Return m_cAusgaben
        End Get
        Set(Value As Decimal)
            m_cAusgaben = Value
        End Set
    End Property
    Property cEinnahmen As Decimal
        Get
            Return m_cEinnahmen
        End Get
        Set(Value As Decimal)
            m_cEinnahmen = Value
        End Set
    End Property


    Property sRechnungsnummer As String
        Get
            Return m_sRechnungsnummer
        End Get
        Set(Value As String)
            m_sRechnungsnummer = Value
        End Set
    End Property
    ''' <summary>
    ''' Must not be set to Nothing, because dAktennummer calls Trim on it when the cached number is
    ''' 0.
    ''' </summary>
    Property sAktennummer As String
        Get
            Return m_sAktennummer
        End Get
        Set(Value As String)
            m_sAktennummer = Value
        End Set
    End Property
    Property sGegenAktennummerBeiUmbuchung As String
        Get
            Return m_sGegenAktennummerBeiUmbuchung
        End Get
        Set(Value As String)
            m_sGegenAktennummerBeiUmbuchung = Value
        End Set
    End Property
    ''' <summary>
    ''' Computed on first read from sAktennummer through Aktennummerrevers, then cached. It is
    ''' recomputed only while the field is 0, so changing sAktennummer after a non-zero result does
    ''' not update it unless 0 is assigned first. The And evaluates both sides, so the string is
    ''' always trimmed.
    ''' </summary>
    Friend Property dAktennummer As Double
        Get
            If m_dAktennummer = 0 And m_sAktennummer.Trim.Length > 0 Then
                m_dAktennummer = OPliste.OPFunktionen.Aktennummerrevers(m_sAktennummer)
            End If
            Return m_dAktennummer
        End Get
        Set(Value As Double)
            m_dAktennummer = Value
        End Set
    End Property

    Property bZM As Boolean
        Get
            Return m_bZM
        End Get
        Set(Value As Boolean)
            m_bZM = Value
        End Set
    End Property
    Property lSachKonto As Integer
        Get
            Return m_lSachKonto
        End Get
        Set(Value As Integer)
            m_lSachKonto = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting this replaces the list that the NewOPBuchung properties append to.
    ''' </summary>
    Property listOPBuchungen As List(Of galvolin.fib.OPliste.OPBuchSatz)
        Get
            Return m_listOPBuchungen
        End Get
        Set(Value As List(Of galvolin.fib.OPliste.OPBuchSatz))
            m_listOPBuchungen = Value
        End Set
    End Property
    ''' <summary>
    ''' Each Get builds an OPBuchSatz for the given invoice number, appends it and returns it, so
    ''' each read adds one record. The Set path appends Value, and the sRechnungsnummer argument
    ''' plays no part there.
    ''' </summary>
    <XmlIgnore()>
    Public Property [NewOPBuchung](ByVal sRechnungsnummer As String) As galvolin.fib.OPliste.OPBuchSatz
        Get
            Dim ob As New galvolin.fib.OPliste.OPBuchSatz(sRechnungsnummer)

            m_listOPBuchungen.Add(ob)

            Return m_listOPBuchungen.Item(m_listOPBuchungen.Count - 1)

        End Get
        Set(Value As galvolin.fib.OPliste.OPBuchSatz)
            m_listOPBuchungen.Add(Value)

        End Set

    End Property
    ''' <summary>
    ''' Parameterless form: each read appends and returns a default OPBuchSatz; assigning appends
    ''' the value.
    ''' </summary>
    <XmlIgnore()>
    Public Property NewOPBuchung As galvolin.fib.OPliste.OPBuchSatz
        Get
            Dim ob As New galvolin.fib.OPliste.OPBuchSatz

            m_listOPBuchungen.Add(ob)

            Return m_listOPBuchungen.Item(m_listOPBuchungen.Count - 1)

        End Get
        Set(Value As galvolin.fib.OPliste.OPBuchSatz)
            m_listOPBuchungen.Add(Value)

        End Set

    End Property

    ''' <summary>
    ''' Strings start empty, the document ID array starts empty, and the OP list is created so the
    ''' NewOPBuchung properties can append immediately.
    ''' </summary>
    Public Sub New()
        m_sGegenAktennummerBeiUmbuchung = String.Empty
        m_sAktennummer = String.Empty
        m_sRechnungsnummer = String.Empty
        m_sSachbearbeiter = String.Empty


        iDMSDocumentIDs = {}

        m_listOPBuchungen = New List(Of galvolin.fib.OPliste.OPBuchSatz)
    End Sub

End Class

''' <summary>
''' Plain holder. Buchungstext is not initialized and stays Nothing until assigned.
''' </summary>
Public Class clsHebegebühr

    Private m_Betrag As Decimal
    Private m_MwStSatz As Decimal
    Private m_Ausgleichen As Boolean
    Private m_Buchungstext As String

    Property Betrag As Decimal
        Get
            Return m_Betrag
        End Get
        Set(Value As Decimal)
            m_Betrag = Value
        End Set
    End Property

    Property MwStSatz As Decimal
        Get
            Return m_MwStSatz
        End Get
        Set(Value As Decimal)
            m_MwStSatz = Value
        End Set
    End Property

    Property Ausgleichen As Boolean
        Get
            Return m_Ausgleichen
        End Get
        Set(Value As Boolean)
            m_Ausgleichen = Value
        End Set
    End Property

    Property Buchungstext As String
        Get
            Return m_Buchungstext
        End Get
        Set(Value As String)
            m_Buchungstext = Value
        End Set
    End Property

End Class
''' <summary>
''' Plain holder with an empty constructor. Its strings, including the rate MwstsatzZV that is kept
''' as text, start as Nothing.
''' </summary>
Public Class clsZVBuchung

#Region "Properties und Variablen"
    Private m_buchschlzv As Integer
    Private m_buchwohinzv As Integer
    Private m_WelcherSchuldner As Integer
    Private m_ZVBuchungstext As String
    Private m_dtBuchungsdatumZV As Date
    Private m_ZVAktennummer As String
    Private m_Vorsteuerabzug As Boolean
    Private m_BuchungsbetragZV As Decimal
    Private m_MwstsatzZV As String
    Private m_BetragHebegebühr As Decimal
#End Region


    Public Sub New()
    End Sub


    Property BetragHebegebühr As Decimal
        Get
            Return m_BetragHebegebühr
        End Get
        Set(Value As Decimal)
            m_BetragHebegebühr = Value
        End Set
    End Property

    Property MwstsatzZV As String
        Get
            Return m_MwstsatzZV
        End Get
        Set(Value As String)
            m_MwstsatzZV = Value
        End Set
    End Property

    Property ZVAktennummer As String
        Get
            Return m_ZVAktennummer
        End Get
        Set(Value As String)
            m_ZVAktennummer = Value
        End Set
    End Property

    Property dtBuchungsdatumZV As Date
        Get
            Return m_dtBuchungsdatumZV
        End Get
        Set(Value As Date)
            m_dtBuchungsdatumZV = Value
        End Set
    End Property


    Property WelcherSchuldner As Integer
        Get
            Return m_WelcherSchuldner
        End Get
        Set(Value As Integer)
            m_WelcherSchuldner = Value
        End Set
    End Property

    Property buchwohinzv As Integer
        Get
            Return m_buchwohinzv
        End Get
        Set(Value As Integer)
            m_buchwohinzv = Value
        End Set
    End Property

    Property buchSchlZV As Integer
        Get
            Return m_buchschlzv
        End Get
        Set(Value As Integer)
            m_buchschlzv = Value
        End Set
    End Property

    Property ZVBuchungstext As String
        Get
            Return m_ZVBuchungstext
        End Get
        Set(Value As String)
            m_ZVBuchungstext = Value
        End Set
    End Property
    Property Vorsteuerabzug As Boolean
        Get
            Return m_Vorsteuerabzug
        End Get
        Set(Value As Boolean)
            m_Vorsteuerabzug = Value
        End Set
    End Property
    Property BuchungsbetragZV As Decimal
        Get
            Return m_BuchungsbetragZV
        End Get
        Set(Value As Decimal)
            m_BuchungsbetragZV = Value
        End Set
    End Property
End Class
''' <summary>
''' Plain holder. clsHauptbuchung.Kostenzinsen creates an instance on first read.
''' </summary>
Public Class clsKostenzinsen

#Region "Properties und Variablen"
    Private m_Kostenzinsen As Decimal
    Private m_Buchungstext As String
    Private m_KostenzinsenanMandant As Boolean
#End Region
    Public Sub New()
    End Sub
    Property Kostenzinsen As Decimal
        Get
            Return m_Kostenzinsen
        End Get
        Set(Value As Decimal)
            m_Kostenzinsen = Value
        End Set
    End Property

    Property Buchungstext As String
        Get
            Return m_Buchungstext
        End Get
        Set(Value As String)
            m_Buchungstext = Value
        End Set
    End Property

    Property KostenzinsenanMandant As Boolean
        Get
            Return m_KostenzinsenanMandant
        End Get
        Set(Value As Boolean)
            m_KostenzinsenanMandant = Value
        End Set
    End Property
End Class
''' <summary>
''' Klasse für die Konten/BWA-Zuordnung, für den Export
''' </summary>
''' <remarks></remarks>
Public Class KontenZuordnung
    ''' <summary>
    ''' All three start as Nothing. The clsBWAroutinen producers fill sKonto with a numeric account
    ''' as text, sZuordnung with a label, and sArt with a type marker.
    ''' </summary>
    Private m_sKonto As String
    Private m_sZuordnung As String
    Private m_sArt As String
    Public Property sArt() As String
        Get
            Return m_sArt
        End Get
        Set(ByVal value As String)
            m_sArt = value
        End Set
    End Property
    Public Property sZuordnung() As String
        Get
            Return m_sZuordnung
        End Get
        Set(ByVal value As String)
            m_sZuordnung = value
        End Set
    End Property
    Public Property sKonto() As String
        Get
            Return m_sKonto
        End Get
        Set(ByVal value As String)
            m_sKonto = value
        End Set
    End Property

End Class

''' <summary>
''' Builds account mappings and holds one provider-neutral connection and command. The constructor
''' fixes these to OleDb and a database file under the pool path.
''' </summary>
Public Class clsBWAroutinen
    Private oConn As System.Data.Common.DbConnection
    Private oCmd As System.Data.Common.DbCommand
    Private oDA As System.Data.Common.DbDataAdapter
    Private oParameter As System.Data.Common.DbParameter
    Private oDRDaten As System.Data.Common.DbDataReader

    ''' <summary>
    ''' Liefert eine Liste mit Kontenzuordnungen zurück
    ''' </summary>
    ''' <remarks></remarks>
    Public Function getZuordnungBWAKonten() As List(Of KontenZuordnung)
        ' A new list is created per call. The other getZuordnung functions instead extend a list
        ' handed in by the caller.
        Dim listZuordnung As New List(Of KontenZuordnung)
        ' Using disposes the KontenFunktionen instance even if Fill or the loops throw.
        Using oKonten As New KontenFunktionen
            oKonten.Type = KontenFunktionsTyp.BWA
            oKonten.Fill()
            ' Only functions of type BWA with subtype BWA_Std are taken. Each account in each
            ' function becomes one entry, so an account listed under two functions appears twice.
            Dim lst = oKonten(KontenFunktionsTyp.BWA, KontenFunktionsSubTyp.BWA_Std)
            For Each oFunktion In lst
                For Each oKonto In oFunktion.Konten
                    Dim oB As New KontenZuordnung
                    ' Numbers are left-padded with zeros to four digits; for example, 27 becomes
                    ' "0027", while 12345 stays "12345" because PadLeft never truncates.
                    oB.sKonto = oKonto.iNummer.ToString.PadLeft(4, "0")
                    oB.sZuordnung = "BWA - " & oFunktion.Name
                    oB.sArt = "BWA"
                    listZuordnung.Add(oB)
                Next
            Next

        End Using

        Return listZuordnung
    End Function

    ''' <summary>
    ''' Appends E/Ü entries for the given year to the caller's list and returns that same instance,
    ''' so the result and the argument are one object. The list must not be Nothing if any account
    ''' is found, since Add is called on it.
    ''' </summary>
    Public Function getZuordnungEUEFormular(ByVal listZuordnung As List(Of KontenZuordnung), ByVal Jahr As Integer) As List(Of KontenZuordnung)
        Using oKonten As New KontenFunktionen
            oKonten.Type = KontenFunktionsTyp.EUeFormular
            ' Year is set before Fill so the loaded functions belong to that year.
            oKonten.Year = Jahr
            oKonten.Fill()
            Dim lst = oKonten(KontenFunktionsTyp.EUeFormular, KontenFunktionsSubTyp.None)
            For Each oFunktion In lst
                For Each oKonto In oFunktion.Konten
                    Dim oB As New KontenZuordnung
                    oB.sKonto = oKonto.iNummer.ToString.PadLeft(4, "0")
                    oB.sZuordnung = "E/Ü - " & oFunktion.Name
                    oB.sArt = "E/Ü"
                    listZuordnung.Add(oB)
                Next
            Next
        End Using
        Return listZuordnung

    End Function

    ''' <summary>
    ''' Reads a pool file of 99 two-character slots and, for each non-blank slot i, adds accounts
    ''' 1601+i and 1701+i with the raw slot text as sArt. Example: a non-blank slot at characters 8
    ''' and 9 (i = 4) adds 1605 and 1705. It returns Nothing when the file is missing, too short, or
    ''' reading throws. Entries already added to the caller's list stay there in that case.
    ''' </summary>
    Public Function getZuordnungAuslagenFremdgeld(ByVal listZuordnung As List(Of KontenZuordnung)) As List(Of KontenZuordnung)


        Dim sDateiName As String = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\faerw"
        Dim scontent As String

        Try
            If galvolin.common.ramain.RARuntime.Instance.RAFileExist(sDateiName) = galvolin.common.ramain.RAFILEEXIST.FILEDOESNOTEXIST Then
                Return Nothing
            End If
            scontent = galvolin.common.ramain.RARuntime.Instance.FileToString(sDateiName)
            ' 99 slots of 2 characters need 198 characters. Slot 98 ends at index 197, so a
            ' shorter string would make Substring throw.
            If scontent.Length < 198 Then
                Return Nothing
            End If
            For i = 0 To 98

                ' Blank slots are skipped after trimming. The stored sArt below is the untrimmed
                ' two-character text, so "A " keeps its trailing space.
                If scontent.Substring(i * 2, 2).Trim.Length > 0 Then

                    Dim oB As New KontenZuordnung
                    oB.sKonto = (i + 1601).ToString
                    oB.sZuordnung = ""
                    oB.sArt = scontent.Substring(i * 2, 2)
                    listZuordnung.Add(oB)
                    oB = New KontenZuordnung
                    oB.sKonto = (i + 1701).ToString
                    oB.sZuordnung = ""
                    oB.sArt = scontent.Substring(i * 2, 2)
                    listZuordnung.Add(oB)

                End If
            Next

            Return listZuordnung

        Catch ex As Exception
            ' Shows the error and returns Nothing instead of rethrowing, so callers only see the
            ' Nothing result.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Fehler beim Lesen der Datei: " & sDateiName)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs sSQL as given and returns the reader. The connection is opened on demand and left open,
    ''' so the caller must close the reader and the connection.
    ''' </summary>
    Friend Function Fill_Data(ByVal sSQL As String) As System.Data.Common.DbDataReader

        ' oCmd is wired to oConn in InitAdapter, so this returns Nothing only when that wiring did
        ' not happen.
        If oCmd.Connection Is Nothing Then
            Return Nothing
        End If

        Try

            With oCmd
                .CommandText = sSQL
                If oConn.State = ConnectionState.Closed Then oConn.Open()
                oDRDaten = .ExecuteReader

            End With
        Catch ex As Exception
            ' After an error the method falls through and returns whatever oDRDaten already held:
            ' Nothing on the first call, or the reader from an earlier call.
            MsgBox(ex.Message)
        End Try

        Return oDRDaten

    End Function
    ''' <summary>
    ''' Builds the database path under the pool path and prepares an OleDb connection with that file
    ''' as data source. Nothing is opened here; Fill_Data opens the connection on first use.
    ''' </summary>
    Public Sub New()
        Dim sFilename As String = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\mdb\bwa.mdb"

        galvolin.common.ramain.RARuntime.Instance.get_RAFileExist(sFilename)

        ' Must run before the next line, since it creates oConn.
        InitAdapter("System.Data.OleDb")
        oConn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0; Data Source=" & sFilename & ";"

    End Sub

    ''' <summary>
    ''' Creates the connection, command, adapter and parameter from the provider factory registered
    ''' under sProvider, and attaches the command to the connection. With Nothing as input it
    ''' returns early, leaving oConn and oCmd Nothing.
    ''' </summary>
    Private Sub InitAdapter(ByVal sProvider As String)
        If sProvider Is Nothing Then Exit Sub
        Dim ofact As System.Data.Common.DbProviderFactory = System.Data.Common.DbProviderFactories.GetFactory(sProvider)


        oConn = ofact.CreateConnection()
        oCmd = ofact.CreateCommand()
        oCmd.Connection = oConn
        oDA = ofact.CreateDataAdapter()
        ' Passthrough keeps source column names when no mapping exists. AddWithKey adds missing
        ' columns together with primary key information when the adapter fills a table.
        oDA.MissingMappingAction = MissingMappingAction.Passthrough
        oDA.MissingSchemaAction = MissingSchemaAction.AddWithKey
        oParameter = ofact.CreateParameter
    End Sub

End Class
