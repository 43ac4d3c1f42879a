''' <summary>
''' Klasse mit allen Informationen zur Bankverbindung
''' </summary>
Public Class clsBankverbindung


    ''' <summary>
    ''' Change marker kept only through bGeändert; nothing in this class sets it when another
    ''' property changes, so callers decide when a bank connection counts as edited.
    ''' </summary>
    Private m_bGeändert As Boolean


    ''' <summary>
    ''' IBAN-Nr
    ''' </summary>
    Private m_sIBAN As String = String.Empty

    ''' <summary>
    ''' BIC-Nr
    ''' </summary>
    Private m_sBIC As String = String.Empty


    ' Hauptbuchhaltungseinträge
    Private m_bHauptEintrag As Boolean

    ''' <summary>
    ''' Bankverbindung Standartwert
    ''' </summary>        
    Private m_bStandardwert As Boolean

    ''' <summary>
    ''' Bankleitzahl
    ''' </summary>        
    Private m_sBankleitzahl As String

    ''' <summary>
    ''' Bankname
    ''' </summary>        
    Private m_sBankname As String

    ''' <summary>
    ''' Bankort
    ''' </summary>        
    Private m_sBankort As String

    ''' <summary>
    ''' Kontoinhaber
    ''' </summary>        
    Private m_sKontoinhaber As String

    ''' <summary>
    ''' Kontonummer
    ''' </summary>        
    Private m_sKontonummer As String

    ''' <summary>
    ''' Bemerkung zu Bankverbindung
    ''' </summary>        
    Private m_sBemerkung As String = String.Empty

    Property bGeändert() As Boolean
        Get
            bGeändert = m_bGeändert
        End Get
        Set(ByVal Value As Boolean)
            m_bGeändert = Value
        End Set
    End Property


    Property bHauptEintrag() As Boolean

        Get
            bHauptEintrag = m_bHauptEintrag
        End Get

        Set(ByVal Value As Boolean)
            m_bHauptEintrag = Value
        End Set
    End Property
    Private msMandatsRefNr As String = String.Empty
    Private msMandatsDatum As String = String.Empty
    Private mbFirmenlastschrift As Boolean
    ''' <summary>
    ''' colBankverbindung.AddCls reads this on the incoming entry. While it is True, the mandate
    ''' reference must match as well as the IBAN. While it is False, the branches that compare IBANs
    ''' match by IBAN alone.
    ''' </summary>
    Private m_bMandatsRefNrPruefen As Boolean = True
    ''' <summary>
    ''' Flag das festlegt, ob bei der Suche nach der Bankverbindung, die MandatsRefNr berücksichtigt wird
    ''' </summary>
    ''' <remarks>Standard ist True</remarks>
    Friend Property bMandatsRefNrPruefen() As Boolean
        Get
            Return Me.m_bMandatsRefNrPruefen
        End Get
        Set(ByVal Value As Boolean)
            m_bMandatsRefNrPruefen = Value
        End Set
    End Property

    Property bStandardwert() As Boolean
        Get
            bStandardwert = m_bStandardwert
        End Get
        Set(ByVal Wert As Boolean)
            m_bStandardwert = Wert
        End Set
    End Property

    Property sBankleitzahl() As String
        Get
            sBankleitzahl = m_sBankleitzahl
        End Get

        Set(ByVal Value As String)
            m_sBankleitzahl = Value
        End Set
    End Property

    Property sBankname() As String

        Get
            sBankname = m_sBankname
        End Get

        Set(ByVal Value As String)
            m_sBankname = Value
        End Set
    End Property

    ''' <summary>
    ''' Either the sIBAN getter or the sBIC getter can set this to True, and nothing in this class
    ''' clears it. From then on the sIBAN getter returns the stored IBAN without deriving one or
    ''' looking up a bank name.
    ''' </summary>
    Dim m_bKeineWandlung As Boolean
    ''' <summary>
    ''' The getter has side effects. When no IBAN is stored but Bankleitzahl and Kontonummer are, it
    ''' builds the IBAN through clsIBAN.BildeIBAN and takes the BIC read back from the third
    ''' argument. It also fills an empty bank name for German IBANs. The setter only stores the
    ''' value.
    ''' </summary>
    Property sIBAN() As String
        Get
            Dim lCIBAN As clsIBAN = Nothing
            If Not m_bKeineWandlung Then

                If (Len(m_sIBAN) = 0 And Len(m_sKontonummer) > 0 And Len(m_sBankleitzahl) > 0) Then
                    ' IBAN-Wandeln
                    lCIBAN = New clsIBAN
                    lCIBAN.bSilentMode = True
                    ' Set before the call, so derivation runs at most once per object, even if
                    ' BildeIBAN returns an empty string.
                    m_bKeineWandlung = True
                    Dim lktmpBic As String = String.Empty
                    Me.m_sIBAN = lCIBAN.BildeIBAN(Me.m_sBankleitzahl, Me.m_sKontonummer, lktmpBic)
                    ' The derived BIC replaces any stored BIC, even when the derived value is
                    ' empty.
                    If (lktmpBic <> Me.m_sBIC) Then
                        Me.m_sBIC = lktmpBic
                    End If
                End If
                ' A bank name is looked up only for IBANs starting with "DE", and only while no
                ' bank name is stored. The clsIBAN from the derivation is reused if one exists;
                ' otherwise a new one is built with the constructor argument True.
                If String.IsNullOrEmpty(Me.m_sBankname) AndAlso Not String.IsNullOrEmpty(Me.m_sIBAN) AndAlso Me.m_sIBAN.StartsWith("DE") Then
                    If lCIBAN Is Nothing Then
                        lCIBAN = New clsIBAN(True)
                        lCIBAN.bSilentMode = True
                    End If
                    Me.m_sBankname = lCIBAN.GetBankname(Me.m_sIBAN)
                End If
                ' Disposes whichever clsIBAN this call created; there is none when neither branch
                ' ran.
                If (lCIBAN IsNot Nothing) Then
                    lCIBAN.Dispose()
                    lCIBAN = Nothing
                End If
            End If
            Return m_sIBAN
        End Get

        Set(ByVal Value As String)
            m_sIBAN = Value
        End Set
    End Property

    ''' <summary>
    ''' When no BIC is stored but Bankleitzahl and Kontonummer are, the getter derives it, as sIBAN
    ''' does. It also sets m_bKeineWandlung, which stops any later IBAN derivation or bank name
    ''' lookup in the sIBAN getter.
    ''' </summary>
    Property sBIC() As String
        Get
            If (Len(m_sBIC) = 0 And Len(m_sKontonummer) > 0 And Len(m_sBankleitzahl) > 0) Then
                ' BIC-Wandeln
                m_bKeineWandlung = True
                Dim lktmp As String = String.Empty
                Using clsCIBAN As New clsIBAN
                    clsCIBAN.bSilentMode = True
                    ' The result goes through the sIBAN setter, so any IBAN already stored is
                    ' replaced. The following read of sIBAN returns it directly because
                    ' m_bKeineWandlung is already True.
                    sIBAN = clsCIBAN.BildeIBAN(m_sBankleitzahl, m_sKontonummer, lktmp)
                End Using
                ' The BIC is taken only when an IBAN came back. Otherwise m_sBIC stays empty and
                ' the next read tries again.
                If (Len(sIBAN) > 0) Then
                    m_sBIC = lktmp
                    If (Len(m_sIBAN) = 0) Then
                        m_sIBAN = sIBAN
                    End If

                End If
            End If


            sBIC = m_sBIC

        End Get

        Set(ByVal Value As String)
            m_sBIC = Value
        End Set
    End Property

    Property sBankOrt() As String

        Get
            sBankOrt = m_sBankort
        End Get

        Set(ByVal Value As String)
            m_sBankort = Value
        End Set
    End Property

    Property sKontoinhaber() As String
        Get
            sKontoinhaber = m_sKontoinhaber
        End Get
        Set(ByVal Value As String)
            m_sKontoinhaber = Value
        End Set
    End Property

    Property sKontonummer() As String

        Get
            sKontonummer = m_sKontonummer
        End Get

        Set(ByVal Value As String)
            m_sKontonummer = Value
        End Set
    End Property

    Property sBemerkung() As String

        Get
            sBemerkung = m_sBemerkung
        End Get

        Set(ByVal Value As String)
            m_sBemerkung = Value
        End Set
    End Property

    ''' <summary>
    ''' Mandatsreferenznummer
    ''' </summary>
    Property sMandatsRefNr() As String
        Get
            sMandatsRefNr = Me.msMandatsRefNr
        End Get
        Set(ByVal Value As String)
            Me.msMandatsRefNr = Value
        End Set
    End Property

    ''' <summary>
    ''' Datum Mandat
    ''' </summary>
    Property sMandatsDatum() As String
        Get
            sMandatsDatum = Me.msMandatsDatum
        End Get
        Set(ByVal Value As String)
            Me.msMandatsDatum = Value
        End Set
    End Property

    ''' <summary>
    ''' Flag ob die Bankverbindung als Firmenlastschrift im Mandat genutzt wird.
    ''' </summary>
    Property bFirmenlastschrift() As Boolean
        Get
            Return Me.mbFirmenlastschrift
        End Get
        Set(ByVal Value As Boolean)
            Me.mbFirmenlastschrift = Value
        End Set
    End Property

    Public Overrides Function ToString() As String

        ' ToString reads the fields directly, so it never triggers derivation. The BIC is appended
        ' only when it does not contain "DE": bank name "Bank", IBAN "DE12" and BIC "ABCDDEFF"
        ' give "Bank DE12".
        ToString = Me.m_sBankname & " " & Me.m_sIBAN & If(Me.m_sBIC.Contains("DE"), "", " " & Me.m_sBIC)

    End Function

End Class
