''' <summary>
''' Auswahl-Kriterien eines Ansprechpartners in der Adreße
''' Ansprechpartner-Artefakt in RAKomm
''' </summary>
''' <remarks>
''' Title:         AnsprechpartnerAuswahl
''' </remarks>
Public Class colAnsprechpartner
    Inherits List(Of clsAnsprechpartner)

    ''' <summary>
    ''' The members start at 1, so a field of this type that was never assigned holds 0, which
    ''' matches none of them. AnsprechpartnerAuswahl takes Adressstruktur when no call mode is
    ''' passed.
    ''' </summary>
    Enum enumAnsprechFenster
        ''' <summary>
        ''' Element "Ansprechparter" in Adressstruktur.xml
        ''' </summary>
        Adressstruktur = 1
        AdressenWindow = 2
        AufrufMitAender = 3
    End Enum

    Private m_bKeineNeuenNummern As Boolean
    ''' <summary>
    ''' Change flag of the collection itself. AddCls stamps its current value onto every copy it
    ''' adds, so it must be set before adding if the new entries should carry it.
    ''' </summary>
    Private m_bGeändert As Boolean
    Private mlEinstellung As enumAnsprechFenster
    Private mbÄnderungNichtGespeichert As Boolean
    ''' <summary>
    ''' Both strings start as String.Empty, so the properties below return an empty string rather
    ''' than Nothing until a caller assigns them.
    ''' </summary>
    Private msCaptionBezeichnungFürListe As String = String.Empty
    Private msAdresskennzeichen1 As String = String.Empty

    Friend Property sAdressKennzeichen1 As String
        Get
            sAdressKennzeichen1 = msAdresskennzeichen1
        End Get
        Set(value As String)
            msAdresskennzeichen1 = value
        End Set
    End Property

    Friend Property sCaptionBezeichnungFürListe As String
        Get
            sCaptionBezeichnungFürListe = msCaptionBezeichnungFürListe
        End Get
        Set(value As String)
            msCaptionBezeichnungFürListe = value
        End Set
    End Property

    Friend Property bÄnderungNichtGespeichert As Boolean
        Get
            bÄnderungNichtGespeichert = mbÄnderungNichtGespeichert
        End Get
        Set(value As Boolean)
            mbÄnderungNichtGespeichert = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only to callers, so the value can only change from inside the class through
    ''' mlEinstellung.
    ''' </summary>
    Friend ReadOnly Property lEinstellung() As enumAnsprechFenster
        Get
            Return mlEinstellung
        End Get
    End Property

    ''' <summary>
    ''' Looks up an entry by its lAnsprechpartnerNr value rather than by its position in the list.
    ''' It walks a ToList snapshot and stops at the first entry whose number equals vntIndexKey, so
    ''' with duplicate numbers the earliest entry wins.
    ''' </summary>
    Public Overloads ReadOnly Property Item(ByVal vntIndexKey As Integer) As clsAnsprechpartner
        Get
            Dim bgefunden As Boolean
            Dim objekt As clsAnsprechpartner = Nothing

            ' Any exception raised while scanning is swallowed, so the getter itself does not
            ' throw.
            Try
                For Each objekt In Me.ToList
                    If objekt.lAnsprechpartnerNr = vntIndexKey Then
                        bgefunden = True
                        Exit For
                    End If
                Next
            Catch Ex As Exception
            End Try

            If bgefunden Then
                Return objekt
            Else
                Return objekt
            End If
        End Get

    End Property

    ''' <summary>
    ''' Adds a field-by-field copy of Ansprechpartner and returns that copy, so later edits to the
    ''' returned object change the list entry while the argument stays a separate instance. The new
    ''' entry's bBriefanredeNichtÄndern keeps its default False, so its sAnrede getter derives the
    ''' salutation from lAnredeNummer again.
    ''' </summary>
    Public Function AddCls(ByRef Ansprechpartner As clsAnsprechpartner, Optional ByRef sKey As String = Nothing) As clsAnsprechpartner
        Dim tmpAnsprech As New clsAnsprechpartner
        With Ansprechpartner
            ' This is set first so that reading .sAnrede below returns the stored raw text instead
            ' of the text derived from lAnredeNummer. Without it, a derived value such as "Herrn"
            ' would be written into the copy's m_sAnrede.
            .bBriefanredeNichtÄndern = True

            tmpAnsprech.bEMailAnfragenAutorisierung = .bEMailAnfragenAutorisierung
            tmpAnsprech.E_Mail = .E_Mail
            tmpAnsprech.lAnsprechpartnerNr = .lAnsprechpartnerNr
            tmpAnsprech.sAnrede = .sAnrede
            tmpAnsprech.lAnredeNummer = .lAnredeNummer
            tmpAnsprech.sBemerkung = .sBemerkung
            tmpAnsprech.sBriefanrede = .sBriefanrede
            tmpAnsprech.sFax = .sFax
            tmpAnsprech.sMobilTelefon = .sMobilTelefon
            tmpAnsprech.sNachname = .sNachname
            tmpAnsprech.sTelefon1 = .sTelefon1
            tmpAnsprech.sTelefon2 = .sTelefon2
            tmpAnsprech.sTitel = .sTitel
            tmpAnsprech.sVorname = .sVorname
            tmpAnsprech.dtGeburtstag = .dtGeburtstag
            tmpAnsprech.sAbteilung = .sAbteilung
            tmpAnsprech.sAdelspraedikat = .sAdelspraedikat

            tmpAnsprech.sRAEAdresse = .sRAEAdresse
            ' The copy's change flag comes from the collection's bGeändert, not from the source
            ' contact.
            tmpAnsprech.bGeändert = Me.bGeändert
            tmpAnsprech.lAnsprechpartnerZurAdresse = .lAnsprechpartnerZurAdresse
            tmpAnsprech.lAdressnummer = .lAdressnummer
            tmpAnsprech.BeaId = .BeaId
            tmpAnsprech.BeaUser = .BeaUser
            ' Cleared afterwards whatever value it had before the call, so the source's sAnrede
            ' returns derived text again.
            .bBriefanredeNichtÄndern = False
        End With
        ' Only the copy goes into the list. It is appended at the end without comparing
        ' lAnsprechpartnerNr against existing entries.
        Me.Add(tmpAnsprech)

        Return tmpAnsprech
    End Function

    Public Property bGeändert() As Boolean
        Get
            bGeändert = m_bGeändert
        End Get
        Set(ByVal Wert As Boolean)
            m_bGeändert = Wert
        End Set
    End Property

    Friend Property bKeineNeuenNummern() As Boolean
        Get
            Return m_bKeineNeuenNummern
        End Get
        Set(ByVal Wert As Boolean)
            m_bKeineNeuenNummern = Wert
        End Set
    End Property

    Public Function AnsprechpartnerAuswahl(ByRef lAnsprechNr As Integer, Optional ByVal AufrufArt As enumAnsprechFenster = enumAnsprechFenster.Adressstruktur) As Boolean

    End Function

End Class


''' <summary>
''' Ansprechpartner-Artefakt in RAKomm
''' </summary>
''' <remarks></remarks>
Public Class clsAnsprechpartner

    ''' <summary>
    ''' Every string field starts as String.Empty, so getters return an empty string unless a caller
    ''' assigns Nothing. sAnsprechpartner still guards each part with ?. for that case.
    ''' </summary>
    Private m_geändert As Boolean
    Private m_lAnredeNummer As Integer
    Private m_E_Mail As String = String.Empty
    Private m_lAnsprechpartnerNr As Integer
    Private m_sAbteilung As String = String.Empty
    Private m_sAdelspraedikat As String = String.Empty
    Private m_sAnrede As String = String.Empty
    ''' <summary>
    ''' A birthday that was never set keeps Date.MinValue, the default value of a Date field.
    ''' </summary>
    Private m_dtGeburtstag As Date
    Private m_sBemerkung As String = String.Empty
    Private m_sBriefanrede As String = String.Empty
    Private m_sFax As String = String.Empty
    Private m_sKey As String = String.Empty
    Private m_sMobilTelefon As String = String.Empty
    Private m_sNachname As String = String.Empty
    Private m_sVorname As String = String.Empty
    Private m_sTelefon1 As String = String.Empty
    Private m_sTelefon2 As String = String.Empty
    Private m_sTitel As String = String.Empty
    Private m_sRAEAdresse As String = String.Empty
    ''' <summary>
    ''' When True, sAnrede returns the stored m_sAnrede unchanged. When False, it maps lAnredeNummer
    ''' to a fixed salutation.
    ''' </summary>
    Private m_bBriefanredeNichtÄndern As Boolean
    Private m_lAnsprechpartnerZurAdresse As Integer
    Private m_lAdressNummer As Integer
    Private mbEMailAnfragenAutorisierung As Boolean = False
    Private m_beaId As String = String.Empty
    Private m_beaUser As String = String.Empty

    Public Property bEMailAnfragenAutorisierung() As Boolean
        Get
            Return mbEMailAnfragenAutorisierung
        End Get
        Set(ByVal Wert As Boolean)
            mbEMailAnfragenAutorisierung = Wert
        End Set
    End Property

    Public Property E_Mail() As String
        Get
            E_Mail = m_E_Mail
        End Get
        Set(ByVal Wert As String)
            m_E_Mail = Wert
        End Set
    End Property

    Public Property lAnsprechpartnerNr() As Integer
        Get
            lAnsprechpartnerNr = m_lAnsprechpartnerNr
        End Get
        Set(ByVal Wert As Integer)
            m_lAnsprechpartnerNr = Wert
        End Set
    End Property

    Public Property sAbteilung() As String
        Get
            sAbteilung = m_sAbteilung
        End Get
        Set(ByVal Wert As String)
            m_sAbteilung = Wert
        End Set
    End Property

    Public Property sAdelspraedikat() As String
        Get
            sAdelspraedikat = m_sAdelspraedikat
        End Get
        Set(ByVal Wert As String)
            m_sAdelspraedikat = Wert
        End Set
    End Property

    Public Property bBriefanredeNichtÄndern() As Boolean
        Get
            bBriefanredeNichtÄndern = m_bBriefanredeNichtÄndern
        End Get
        Set(ByVal Wert As Boolean)
            m_bBriefanredeNichtÄndern = Wert
        End Set
    End Property

    ''' <summary>
    ''' Friend, so only code in the same assembly sets the number that drives the derived sAnrede
    ''' text.
    ''' </summary>
    Friend Property lAnredeNummer() As Integer
        Get
            lAnredeNummer = m_lAnredeNummer
        End Get
        Set(ByVal Wert As Integer)
            m_lAnredeNummer = Wert
        End Set
    End Property

    ''' <summary>
    ''' Getter and setter are asymmetric. The setter always stores the raw text, but the getter
    ''' returns it only while bBriefanredeNichtÄndern is True or lAnredeNummer is 0 or 2. Example:
    ''' with m_sAnrede "Herr" and lAnredeNummer 1 it returns "Herrn"; with lAnredeNummer 3, 6 or any
    ''' other number without a case it returns an empty string.
    ''' </summary>
    Public Property sAnrede() As String
        Get
            If m_bBriefanredeNichtÄndern Then
                Return m_sAnrede
            Else
                ' Numbers 4, 5, 7 and 8 yield a fixed text that ignores m_sAnrede entirely.
                Select Case lAnredeNummer

                    Case 0, 2
                        Return m_sAnrede

                    Case 1
                        'Herr
                        Return "Herrn"

                    Case 4
                        'Herr Rechtsanwalt

                        Return "Herrn Rechtsanwalt"

                    Case 5

                        Return "Frau Rechtsanwältin"

                    Case 7
                        'Herr Notar

                        Return "Herrn Notar"

                    Case 8

                        Return "Frau Notarin"

                    Case Else

                        Return String.Empty

                End Select
            End If

        End Get
        Set(ByVal Wert As String)
            ' Stores the value as given. No mapping happens on write, so a later read can differ
            ' from what was written.
            m_sAnrede = Wert
        End Set
    End Property

    Friend Property bGeändert() As Boolean
        Get
            bGeändert = m_geändert
        End Get
        Set(ByVal Wert As Boolean)
            m_geändert = Wert
        End Set
    End Property

    Public Property dtGeburtstag() As Date
        Get
            dtGeburtstag = m_dtGeburtstag
        End Get
        Set(ByVal Wert As Date)
            m_dtGeburtstag = Wert

        End Set
    End Property

    Public Property sBemerkung() As String
        Get
            sBemerkung = m_sBemerkung
        End Get
        Set(ByVal Wert As String)
            m_sBemerkung = Wert
        End Set
    End Property

    Public Property sBriefanrede() As String
        Get
            sBriefanrede = m_sBriefanrede
        End Get
        Set(ByVal Wert As String)
            m_sBriefanrede = Wert
        End Set
    End Property

    Public Property sFax() As String
        Get
            sFax = m_sFax
        End Get
        Set(ByVal Wert As String)
            m_sFax = Wert
        End Set
    End Property

    Public ReadOnly Property sKey() As String
        Get
            sKey = m_sKey
        End Get
    End Property

    Public Property sMobilTelefon() As String
        Get
            sMobilTelefon = m_sMobilTelefon
        End Get
        Set(ByVal Wert As String)
            m_sMobilTelefon = Wert
        End Set
    End Property

    Public Property sNachname() As String
        Get
            sNachname = m_sNachname
        End Get
        Set(ByVal Wert As String)
            m_sNachname = Wert
        End Set
    End Property

    Public Property sTelefon1() As String
        Get
            sTelefon1 = m_sTelefon1
        End Get
        Set(ByVal Wert As String)
            m_sTelefon1 = Wert
        End Set
    End Property

    Public Property sTelefon2() As String
        Get
            sTelefon2 = m_sTelefon2
        End Get
        Set(ByVal Wert As String)
            m_sTelefon2 = Wert
        End Set
    End Property

    Public Property sTitel() As String
        Get
            sTitel = m_sTitel
        End Get
        Set(ByVal Wert As String)
            m_sTitel = Wert
        End Set
    End Property

    Public Property sVorname() As String
        Get
            sVorname = m_sVorname
        End Get
        Set(ByVal Wert As String)
            m_sVorname = Wert
        End Set
    End Property

    Property BeaId As String
        Get
            Return m_beaId
        End Get
        Set(value As String)
            m_beaId = value
        End Set
    End Property

    Property BeaUser As String
        Get
            Return m_beaUser
        End Get
        Set(value As String)
            m_beaUser = value
        End Set
    End Property

    ''' <summary>
    ''' Builds a display name from the raw fields in the order Anrede, Titel, Vorname,
    ''' Adelspraedikat, Nachname, with one space only between parts that are present. It reads
    ''' m_sAnrede directly, so the lAnredeNummer mapping of sAnrede is not applied. Example: Anrede
    ''' "Frau", Titel "Dr.", empty Vorname and Adelspraedikat, and Nachname "Muster" give "Frau Dr.
    ''' Muster".
    ''' </summary>
    ReadOnly Property sAnsprechpartner As String
        Get
            sAnsprechpartner = String.Empty
            ' For a Nothing field, ?.Length yields Nothing, and Nothing > 0 is not True, so a
            ' Nothing part is skipped just like an empty one.
            If m_sAnrede?.Length > 0 Then sAnsprechpartner = m_sAnrede
            If m_sTitel?.Length > 0 Then
                ' The separator is added only when text already exists, which keeps the result
                ' free of leading spaces.
                If sAnsprechpartner.Length > 0 Then sAnsprechpartner += " "
                sAnsprechpartner += CStr(m_sTitel)
            End If
            If m_sVorname?.Length > 0 Then
                If sAnsprechpartner.Length > 0 Then sAnsprechpartner += " "
                sAnsprechpartner += CStr(m_sVorname)
            End If
            If m_sAdelspraedikat?.Length > 0 Then
                If sAnsprechpartner.Length > 0 Then sAnsprechpartner += " "
                sAnsprechpartner += m_sAdelspraedikat
            End If
            If m_sNachname?.Length > 0 Then
                If sAnsprechpartner.Length > 0 Then sAnsprechpartner += " "
                sAnsprechpartner += m_sNachname
            End If
        End Get
    End Property

    Public Property sRAEAdresse() As String
        Get
            sRAEAdresse = m_sRAEAdresse
        End Get
        Set(ByVal Wert As String)
            m_sRAEAdresse = Wert
        End Set
    End Property

    Public Property lAnsprechpartnerZurAdresse() As Integer
        Get
            lAnsprechpartnerZurAdresse = m_lAnsprechpartnerZurAdresse
        End Get
        Set(ByVal Wert As Integer)
            m_lAnsprechpartnerZurAdresse = Wert
        End Set
    End Property

    Public Property lAdressnummer() As Integer
        Get
            lAdressnummer = m_lAdressNummer
        End Get
        Set(ByVal Wert As Integer)
            m_lAdressNummer = Wert
        End Set
    End Property
End Class
