' Holds in-memory data of a case file: an info block with balances and Sozietät shares, address
' names, case participants, representative addresses and salutation lists. Most classes only store
' values. colAktenbeteiligte maps a requested participant kind through the insolvency status and
' then finds it by stored rank or by position, and clsSozietaet and CountBeteiligte change
' behaviour with conversion states reported by RARuntime.Instance. colVertreterliste rejects a
' second entry with the same address number, and colAnSpAnreden assigns ids and copies entries
' before adding them. The salutation classes compile only when AMALGAMATE is not defined.
Imports System.Collections.Generic

Imports galvolin.common
Imports galvolin.common.ramain
Imports galvolin.common.contracts
''' <summary>
''' The constructor creates both collections, so a new instance returns Nothing for them only after
''' a setter assigns Nothing. The class is marked serializable, so the collection types it holds
''' must be serializable as well.
''' </summary>
<Serializable()>
Public Class clsInfoDatei

    '*** Info-Bereich Anteil ***
    Private mcolInfoDatei As colInfoDatei
    Private mcolSotietätsAnteile As colSozietaetsAnteile

    Private m_curSaldoAktenkonto As Double
    Private m_curSaldoForderung As Double

    Private m_sGeplanteFolgeaktion As String
    Private m_sBemerkung As String

    Property colInfoDatei() As colInfoDatei
        Get
            Return mcolInfoDatei
        End Get
        Set(ByVal Value As colInfoDatei)
            mcolInfoDatei = Value
        End Set
    End Property

    Property colSotietätsAnteile() As colSozietaetsAnteile
        Get
            Return mcolSotietätsAnteile
        End Get
        Set(ByVal Value As colSozietaetsAnteile)
            mcolSotietätsAnteile = Value
        End Set
    End Property

    '*** Info Anteil Standart-Benennung ***
    Property curSaldoAktenkonto() As Double
        Get
            curSaldoAktenkonto = m_curSaldoAktenkonto
        End Get
        Set(ByVal Value As Double)
            m_curSaldoAktenkonto = Value
        End Set
    End Property

    Property curSaldoForderung() As Double
        Get
            curSaldoForderung = m_curSaldoForderung
        End Get
        Set(ByVal Value As Double)
            m_curSaldoForderung = Value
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

    Property sGeplanteFolgeaktion() As String
        Get
            sGeplanteFolgeaktion = m_sGeplanteFolgeaktion
        End Get
        Set(ByVal Value As String)
            m_sGeplanteFolgeaktion = Value
        End Set
    End Property


    Public Sub New()

        mcolInfoDatei = New colInfoDatei
        mcolSotietätsAnteile = New colSozietaetsAnteile

    End Sub

    Protected Overrides Sub Finalize()

        MyBase.Finalize()

    End Sub

End Class

''' <summary>
''' lAdrNr is a public field rather than a property. The name fields have no initializer and start
''' as Nothing.
''' </summary>
Public Class clsAdr
    Private mvarsVorname As String
    Private mvarsNachname As String
    Public lAdrNr As Integer
    Property sVorname() As String
        Get
            sVorname = mvarsVorname
        End Get
        Set(ByVal Value As String)
            mvarsVorname = Value
        End Set
    End Property

    Property sNachname() As String
        Get
            sNachname = mvarsNachname
        End Get
        Set(ByVal Value As String)
            mvarsNachname = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns "Vorname Nachname" when both are present, otherwise whichever one is non-empty, each
    ''' passed through RARuntime.Instance.RAToAnsi. With both empty it returns String.Empty without
    ''' that call. Both names must hold a non-Nothing value first, because Length is read on them
    ''' directly. Example: Vorname "Eva" and Nachname "" give RAToAnsi("Eva").
    ''' </summary>
    ReadOnly Property Vorname_Nachname As String
        Get
            If mvarsVorname.Length > 0 Then
                If sNachname.Length > 0 Then
                    Vorname_Nachname = RARuntime.Instance.RAToAnsi(mvarsVorname + " " + mvarsNachname)
                Else
                    Vorname_Nachname = RARuntime.Instance.RAToAnsi(mvarsVorname)

                End If
            Else
                If mvarsNachname.Length > 0 Then
                    Vorname_Nachname = RARuntime.Instance.RAToAnsi(mvarsNachname)
                Else
                    Vorname_Nachname = String.Empty

                End If
            End If
        End Get
    End Property
End Class
Public Class colAdrListe
    Inherits List(Of clsAdr)
End Class

<Serializable()>
Public Class clsAktenbeteiligter

    Enum EnumBeteiligtensachbearbeiter As Integer

        Keine = 0
        Herr = 1
        Frau = 2

    End Enum


    ''' <summary>
    ''' Apart from m_sBetreffnummer and msAusgewaehlteAnsprechpartner, the string fields have no
    ''' initializer and stay Nothing until set.
    ''' </summary>
    Private m_sNameFuerAktenregister As String
    Private m_bDeaktiviert As Boolean
    Private m_lAdreßnummer As Integer
    Private m_lUnterbeteiligte As Integer
    Private m_lAnsprechpartnerNr As Integer
    Private m_sBetreffzeile1 As String
    Private m_sBetreffzeile2 As String
    Private m_sBetreffzeile3 As String
    Private m_sKennzeichen As String
    Private m_lRangfolge As Integer
    Private m_lBeteiligtenArt As RABeteiligtenArt
    ''' <summary>
    ''' Stores 1 or 0 rather than a Boolean. The Friend constructor writes 1 for a True Vorst and
    ''' leaves 0 otherwise.
    ''' </summary>
    Private m_yVorsteuerabzug As Byte
    Private m_dSelbstbeteiligung As Double
    Private m_sBetreffnummer As String = String.Empty
    Private msAusgewaehlteAnsprechpartner As String = String.Empty
    Private m_AnsprechpartnerListe As List(Of clsAktenbeteiligterAnsprechpartner)

    Property sAusgewaehlteAnsprechpartner As String
        Get
            sAusgewaehlteAnsprechpartner = msAusgewaehlteAnsprechpartner
        End Get
        Set(value As String)
            msAusgewaehlteAnsprechpartner = value
        End Set
    End Property

    Property yVorsteuerabzug() As Byte
        Get
            yVorsteuerabzug = m_yVorsteuerabzug
        End Get

        Set(ByVal Value As Byte)
            m_yVorsteuerabzug = Value
        End Set
    End Property

    Property bDeaktiviert() As Boolean
        Get
            Return m_bDeaktiviert

        End Get
        Set(ByVal Wert As Boolean)
            m_bDeaktiviert = Wert

        End Set
    End Property

    Property lAdressnummer() As Integer

        Get
            Return m_lAdreßnummer

        End Get
        Set(ByVal Wert As Integer)
            m_lAdreßnummer = Wert

        End Set
    End Property

    Property lUnterbeteiligte() As Integer

        Get
            Return m_lUnterbeteiligte

        End Get
        Set(ByVal Wert As Integer)
            m_lUnterbeteiligte = Wert

        End Set
    End Property

    Property lAnsprechpartnerNr() As Integer

        Get
            Return m_lAnsprechpartnerNr

        End Get
        Set(ByVal Wert As Integer)
            m_lAnsprechpartnerNr = Wert

        End Set
    End Property

    Property sBetreffzeile1() As String

        Get
            Return m_sBetreffzeile1

        End Get
        Set(ByVal Wert As String)
            m_sBetreffzeile1 = Wert

        End Set
    End Property

    Property sBetreffzeile2() As String

        Get
            Return m_sBetreffzeile2

        End Get
        Set(ByVal Wert As String)
            m_sBetreffzeile2 = Wert

        End Set
    End Property

    Property sBetreffzeile3() As String

        Get
            Return m_sBetreffzeile3

        End Get
        Set(ByVal Wert As String)
            m_sBetreffzeile3 = Wert

        End Set
    End Property

    Property sKennzeichen() As String

        Get
            Return m_sKennzeichen

        End Get
        Set(ByVal Wert As String)
            m_sKennzeichen = Wert

        End Set
    End Property

    Property lRangfolge() As Integer

        Get
            Return m_lRangfolge

        End Get
        Set(ByVal Wert As Integer)
            m_lRangfolge = Wert

        End Set
    End Property

    Property lBeteiligtenArt() As RABeteiligtenArt

        Get
            Return m_lBeteiligtenArt

        End Get
        Set(ByVal Wert As RABeteiligtenArt)
            m_lBeteiligtenArt = Wert

        End Set
    End Property

    Property dSelbstbeteiligung() As Double

        Get
            Return m_dSelbstbeteiligung

        End Get
        Set(ByVal Wert As Double)
            m_dSelbstbeteiligung = Wert

        End Set
    End Property

    Property sBetreffnummer() As String

        Get
            Return m_sBetreffnummer

        End Get
        Set(ByVal Wert As String)
            m_sBetreffnummer = Wert

        End Set
    End Property

    Property sNameFuerAktenregister() As String
        Get
            sNameFuerAktenregister = m_sNameFuerAktenregister
        End Get
        Set(value As String)
            m_sNameFuerAktenregister = value
        End Set
    End Property

    ''' <summary>
    ''' Creates the list on first read, so the getter never returns Nothing. Assigning Nothing
    ''' through the setter makes the next read start a fresh empty list.
    ''' </summary>
    Public Property AnsprechpartnerListe As List(Of clsAktenbeteiligterAnsprechpartner)
        Get
            If m_AnsprechpartnerListe Is Nothing Then
                m_AnsprechpartnerListe = New List(Of clsAktenbeteiligterAnsprechpartner)
            End If

            Return m_AnsprechpartnerListe
        End Get
        Set(ByVal value As List(Of clsAktenbeteiligterAnsprechpartner))
            m_AnsprechpartnerListe = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        Me.m_sBetreffnummer = String.Empty
        Me.msAusgewaehlteAnsprechpartner = String.Empty
    End Sub

    ''' <summary>
    ''' Fills all fields in one call. lBetart arrives as an Integer and is converted to
    ''' RABeteiligtenArt on assignment, so any integer is accepted even if no member has that value.
    ''' m_sBetreffnummer is first reset and then overwritten with sBetNR, so a Nothing passed for
    ''' sBetNR ends up stored.
    ''' </summary>
    Friend Sub New(ByVal lAdrNr As Integer, ByVal bDeakt As Boolean, ByVal Unterbet As Integer, ByVal Ansp As Integer, ByVal Bet1 As String, ByVal bet2 As String, ByVal bet3 As String, ByVal sKenn As String, ByVal lRang As Integer, ByVal lBetart As Integer, ByVal Vorst As Boolean, ByVal Selbst As Double, ByVal sBetNR As String)
        MyBase.New()
        m_sBetreffnummer = String.Empty
        Me.msAusgewaehlteAnsprechpartner = String.Empty
        Me.m_bDeaktiviert = bDeakt
        Me.m_lAdreßnummer = lAdrNr
        Me.m_lUnterbeteiligte = Unterbet
        Me.m_lAnsprechpartnerNr = Ansp
        Me.m_sBetreffzeile1 = Bet1
        Me.m_sBetreffzeile2 = bet2
        Me.m_sBetreffzeile3 = bet3
        Me.m_sKennzeichen = sKenn
        Me.m_lRangfolge = lRang
        Me.m_lBeteiligtenArt = lBetart
        If Vorst Then Me.m_yVorsteuerabzug = 1
        Me.m_dSelbstbeteiligung = Selbst
        m_sBetreffnummer = sBetNR
    End Sub
End Class

Public Class clsVertreterAdr
    Private mvarclsAdresse As Adresse 'local copy
    Private mvarbKorrespondenzMitDieser As Boolean 'local copy
    Private mvarbHauptAdresse As Boolean 'local copy

    Property bHauptAdresse() As Boolean
        Get
            bHauptAdresse = mvarbHauptAdresse
        End Get
        Set(ByVal Value As Boolean)
            mvarbHauptAdresse = Value
        End Set
    End Property

    Property bKorrespondenzMitDieser() As Boolean
        Get
            bKorrespondenzMitDieser = mvarbKorrespondenzMitDieser
        End Get
        Set(ByVal Value As Boolean)
            mvarbKorrespondenzMitDieser = Value
        End Set
    End Property

    Property clsAdresse() As Adresse
        Get
            clsAdresse = mvarclsAdresse
        End Get
        Set(ByVal Value As Adresse)
            mvarclsAdresse = Value
        End Set
    End Property
End Class

Public Class colVertreterliste
    Inherits List(Of clsVertreterAdr)
    ''' <summary>
    ''' Appends an entry for clsAdresse unless an entry with the same address Nr is already listed;
    ''' in that case it returns Nothing and leaves the list unchanged. The argument and every stored
    ''' entry need a non-Nothing Adresse, since Nr is read from both. Example: with Nr 17 listed, a
    ''' call for Nr 17 returns Nothing, while a call for Nr 18 adds and returns a new entry.
    ''' </summary>
    Public Function Addcls(ByRef clsAdresse As Adresse, ByRef bKorrespondenzMitDieser As Boolean, ByVal bHauptAdresse As Boolean) As clsVertreterAdr

        Dim bDaten As Boolean = False
        Dim tmpScheinwerfer As clsVertreterAdr


        For Each tmpScheinwerfer In Me
            If tmpScheinwerfer.clsAdresse.Nr = clsAdresse.Nr Then
                bDaten = True
                Exit For
            End If
        Next



        If bDaten = True Then
            Addcls = Nothing
        Else
            tmpScheinwerfer = New clsVertreterAdr
            tmpScheinwerfer.clsAdresse = clsAdresse
            tmpScheinwerfer.bHauptAdresse = bHauptAdresse
            tmpScheinwerfer.bKorrespondenzMitDieser = bKorrespondenzMitDieser
            Add(tmpScheinwerfer)
            Addcls = tmpScheinwerfer
            tmpScheinwerfer = Nothing
        End If

    End Function

End Class

''' <summary>
''' Holds a share both as an Integer (mlAnteil) and as a Double (mdAnteil). Which one dAnteil
''' reports depends on the conversion state, so callers must write the field that matches that
''' state.
''' </summary>
<Serializable()>
Public Class clsSozietaet
    Private mlAnteil As Integer
    Private mdAnteil As Double
    Private msSachbearbeiterKürzel As String

    Property lAnteil() As Integer
        Get
            lAnteil = mlAnteil
        End Get
        Set(value As Integer)
            mlAnteil = value
        End Set
    End Property


    Property sSachbearbeiterKürzel() As String
        Get
            sSachbearbeiterKürzel = msSachbearbeiterKürzel
        End Get
        Set(value As String)
            msSachbearbeiterKürzel = value
        End Set
    End Property

    Property dAnteil() As Double

        Get


            ' When RAbWelcherKonvertierungsStand(klSozietaetAdr) is True, the Double is returned;
            ' otherwise the Integer is returned widened to Double. The setter and the two-argument
            ' constructor write only mdAnteil. Example: lAnteil 50 with dAnteil set to 33.5 reads
            ' back as 50 before the conversion and as 33.5 after it.
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.klSozietaetAdr) Then
                Return mdAnteil
            Else
                Return mlAnteil
            End If

        End Get
        Set(value As Double)
            mdAnteil = value
        End Set
    End Property

    Sub New()

    End Sub

    Sub New(sSB As String, Anteil As Double)
        mdAnteil = Anteil
        msSachbearbeiterKürzel = sSB
    End Sub


End Class

<Serializable()>
Public Class colAktenbeteiligte
    Inherits List(Of clsAktenbeteiligter)

    ''' <summary>
    ''' Drives the kind remapping in LiefereBeteiligten. It stays Nothing until assigned, and Visual
    ''' Basic string comparison treats Nothing as equal to String.Empty, so an unset status behaves
    ''' like no status.
    ''' </summary>
    Private msInsolvensverfahrensstatus As String

    ''' <summary>
    ''' Has two meanings, chosen by mode. When the conversion state klSBinBetreffzeile3 is reached
    ''' or gSonderJura is set, it counts the entries of the given kind; otherwise it returns the
    ''' highest lRangfolge among them. Example: three entries of one kind with ranks 1, 2 and 5 give
    ''' 3 in the first mode and 5 in the second, and no entries give 0 in both.
    ''' </summary>
    ReadOnly Property CountBeteiligte(ByVal lBeteiligter As RABeteiligtenArt) As Integer
        Get
            Dim lBeteiliger As Integer = 0
            Dim BeeiligteAkt As clsAktenbeteiligter
            For Each BeeiligteAkt In Me.ToList
                If BeeiligteAkt.lBeteiligtenArt = lBeteiligter Then
                    If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.klSBinBetreffzeile3) Or gSonderJura Then
                        lBeteiliger += 1
                    Else
                        If lBeteiliger < BeeiligteAkt.lRangfolge Then lBeteiliger = BeeiligteAkt.lRangfolge
                    End If
                End If

            Next

            Return lBeteiliger
        End Get
    End Property


    Property sInsolvensverfahrensstatus As String
        Get
            Return msInsolvensverfahrensstatus
        End Get
        Set(value As String)
            msInsolvensverfahrensstatus = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the participant for a kind and rank after translating the requested kind. When
    ''' nothing matches, it returns a new empty clsAktenbeteiligter instead of Nothing. The
    ''' translation runs in a fixed order: Streithelfer first, then the insolvency-status mapping,
    ''' then the Gläubigerausschuss rule, and each step sees the output of the previous one.
    ''' </summary>
    Public Function LiefereBeteiligten(ByVal lBeteiligter As RABeteiligtenArt, ByVal lRangfolge As Integer) As clsAktenbeteiligter
        On Error GoTo Fehler
        Dim BeeiligteAkt As clsAktenbeteiligter
        Dim tmpBeteiligter As New clsAktenbeteiligter

        ' A Streithelfer is looked up as the RAzBr kind with rank 2, whatever rank was passed.
        If lBeteiligter = RABeteiligtenArt.RAStreithelfer Then
            lBeteiligter = RABeteiligtenArt.RAzBr
            lRangfolge = 2
        End If

        Select Case msInsolvensverfahrensstatus

            ' Under status G the three kinds are rotated: InsSchuldner to Mandant, Gegner to
            ' Verwalter, InsGläubiger to Gegner. Each case applies once, so a requested Gegner
            ' becomes Verwalter and is not mapped further.
            Case "G"    'Gesamtvollstreckung

                Select Case lBeteiligter
                    Case RABeteiligtenArt.RAInsSchuldner
                        lBeteiligter = RABeteiligtenArt.RAMandant
                    Case RABeteiligtenArt.RAGegner
                        lBeteiligter = RABeteiligtenArt.RAVerwalter
                    Case RABeteiligtenArt.RAInsGläubiger
                        lBeteiligter = RABeteiligtenArt.RAGegner
                    Case Else
                End Select

            ' S and T share the same rule: a Verwalter request is answered with the Mandant.
            Case "S"    'Sachwalter

                If lBeteiligter = RABeteiligtenArt.RAVerwalter Then lBeteiligter = RABeteiligtenArt.RAMandant

            Case "T"    'Test

                If lBeteiligter = RABeteiligtenArt.RAVerwalter Then lBeteiligter = RABeteiligtenArt.RAMandant
        End Select

        ' For any non-empty status, including values not listed above, Gläubigerausschuss maps to
        ' Mandant with rank 1.
        If msInsolvensverfahrensstatus <> String.Empty Then
            If lBeteiligter = RABeteiligtenArt.RAGlaeubigerausschuss Then
                lBeteiligter = RABeteiligtenArt.RAMandant
                lRangfolge = 1
            End If
        End If

        ' Rank mode: the first entry whose stored lRangfolge equals the requested rank wins.
        ' Example: with entries Gegner rank 3, Mandant, Gegner rank 1, a request for Gegner rank 1
        ' returns the third entry here but the first entry in the position mode below.
        If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.klSBinBetreffzeile3) And Not gSonderJura Then
            'Alle in Felder übertragen
            'Alle Beteiligten durchlaufen bis passende Art/Rang gefunden
            For Each BeeiligteAkt In Me.ToList
                With BeeiligteAkt
                    If .lBeteiligtenArt = lBeteiligter And .lRangfolge = lRangfolge Then
                        'Beeiligten aus der Collection Übertragen
                        tmpBeteiligter = BeeiligteAkt
                        Exit For
                    End If
                End With
            Next

        Else
            'Alle in Felder übertragen
            'Alle Beteiligten durchlaufen bis passende Art/Rang gefunden
            Dim lBeteiligterzurBeteiligtenArt As Integer
            ' Position mode ignores the lRangfolge fields. The rank is the 1-based position among
            ' entries of that kind in list order, so a rank of 0 or less never matches.
            For Each BeeiligteAkt In Me.ToList
                With BeeiligteAkt
                    If .lBeteiligtenArt = lBeteiligter Then
                        lBeteiligterzurBeteiligtenArt += 1

                        If lBeteiligterzurBeteiligtenArt = lRangfolge Then
                            'Beeiligten aus der Collection Übertragen
                            tmpBeteiligter = BeeiligteAkt
                            Exit For
                        End If
                    End If
                End With
            Next
        End If

        LiefereBeteiligten = tmpBeteiligter
        BeeiligteAkt = Nothing
        tmpBeteiligter = Nothing
        Exit Function
' After the message box the function ends without assigning a result, so the caller receives
' Nothing.
Fehler:
        MsgBox(Err.Number & vbCr & "LiefereBeteiligten" & vbCr & Erl, vbCritical Or vbSystemModal Or vbOKOnly Or vbQuestion, My.Application.Info.Title)
    End Function


End Class

#If Not AMALGAMATE Then

''' <summary>
''' Salutation list. The constructor passes the new list to AnredenLesen before any caller can use
''' it.
''' </summary>
Friend Class colAnSpAnreden
    Inherits List(Of clsAnSpAnrede)
    Private m_bGeändert As Boolean

    ''' <summary>
    ''' Compares case-insensitively by upper-casing both sides. It returns the lID of the first
    ''' entry whose sBezeichnung matches, or 0 when none does, so an entry with lID 0 cannot be told
    ''' apart from no match. sText must not be Nothing, because ToUpper is called on it.
    ''' </summary>
    Public Function Exist(ByVal sText As String) As Integer
        sText = sText.ToUpper
        For Each clsAnrede As clsAnSpAnrede In Me
            If UCase(clsAnrede.sBezeichnung) = sText Then
                Exist = clsAnrede.lID
                Exit Function
            End If
        Next clsAnrede
        Exist = 0

    End Function


    ''' <summary>
    ''' Adds a copy of Anrede. When Anrede.lID is 0 or negative, the copy gets one more than the
    ''' highest lID in the list: ids 1, 4 and 2 give 5, and an empty list gives 1. Anrede itself is
    ''' returned with its old lID; the assigned id is on the copy, the last element of the list.
    ''' </summary>
    Public Function AddCls(ByRef Anrede As clsAnSpAnrede) As clsAnSpAnrede
        Dim lID As Integer
        Dim tmpAnrede As clsAnSpAnrede

        If Anrede.lID <= 0 Then
            'kein Key vergeben, deshalb eigene lID vergeben
            lID = 0
            For LL = 0 To Count - 1
                If Me(LL).lID > lID Then lID = Me(LL).lID
            Next
            lID = lID + 1
        End If

        tmpAnrede = New clsAnSpAnrede

        With tmpAnrede
            ' sBezeichnung is copied while the new object's bStandartWert is still False. Copying
            ' the flag first would make the sBezeichnung setter ignore the text.
            .sBezeichnung = Anrede.sBezeichnung
            .bStandartWert = Anrede.bStandartWert
            .lIDBriefanrede = Anrede.lIDBriefanrede
            If Anrede.lID > 0 Then
                .lID = Anrede.lID
            Else
                .lID = lID
            End If
            ' Assigned last because each setter above sets the change flag to True; this line
            ' replaces it with the source's flag.
            .bGeändert = Anrede.bGeändert
        End With
        m_bGeändert = True
        Add(tmpAnrede)
        AddCls = Anrede
    End Function


    Property bGeändert() As Boolean
        Get
            bGeändert = m_bGeändert
        End Get
        Set(ByVal Value As Boolean)
            m_bGeändert = Value
        End Set
    End Property

    Public Sub New()
        AnredenLesen(Me)
    End Sub

End Class

''' <summary>
''' Every setter except bGeändert also sets the change flag, so bGeändert reads True after any
''' assignment until it is cleared explicitly.
''' </summary>
Friend Class clsAnSpAnrede
    Private mvarsBezeichnung As String
    Private mvarlID As Integer
    Private mvarbStandartWert As Boolean
    Private mbGeändert As Boolean 'local copy
    Private mlIDBriefanrede As Integer
    Property lIDBriefanrede() As Integer
        Get
            lIDBriefanrede = mlIDBriefanrede
        End Get
        Set(ByVal Value As Integer)
            mlIDBriefanrede = Value
            mbGeändert = True
        End Set
    End Property

    Property sBezeichnung() As String
        Get
            sBezeichnung = mvarsBezeichnung
        End Get
        Set(ByVal Value As String)
            ' Once bStandartWert is True the text is frozen. Later assignments are ignored and do
            ' not set the change flag.
            If mvarbStandartWert Then Exit Property

            ' The value is cut to its first 30 characters and then trimmed, so leading spaces
            ' count against the limit. Example: 2 spaces followed by 30 letters keep 28 letters.
            mvarsBezeichnung = Trim(Mid$(Value, 1, 30))
            mbGeändert = True
        End Set
    End Property

    Property lID() As Integer
        Get
            lID = mvarlID
        End Get
        Set(ByVal Value As Integer)
            mvarlID = Value
            mbGeändert = True
        End Set
    End Property

    Property bStandartWert() As Boolean
        Get
            bStandartWert = mvarbStandartWert
        End Get
        Set(ByVal Value As Boolean)
            mvarbStandartWert = Value
            mbGeändert = True
        End Set
    End Property

    Friend Property bGeändert() As Boolean
        Get
            bGeändert = mbGeändert
        End Get
        Set(ByVal Wert As Boolean)
            mbGeändert = Wert
        End Set
    End Property
End Class

''' <summary>
''' Follows the same rules as clsAnSpAnrede, without the link id and with a 255-character limit on
''' sBezeichnung.
''' </summary>
Friend Class clsAnSpBriefAnrede
    Private mvarsBezeichnung As String
    Private mvarlID As Integer
    Private mvarbStandartWert As Boolean
    Private mbGeändert As Boolean 'local copy

    Property sBezeichnung() As String
        Get
            sBezeichnung = mvarsBezeichnung
        End Get
        Set(ByVal Value As String)
            If mvarbStandartWert Then Exit Property

            mvarsBezeichnung = Trim(Mid$(Value, 1, 255))
            mbGeändert = True
        End Set
    End Property

    Property lID() As Integer
        Get
            lID = mvarlID
        End Get
        Set(ByVal Value As Integer)
            mvarlID = Value
            mbGeändert = True
        End Set
    End Property

    Property bStandartWert() As Boolean
        Get
            bStandartWert = mvarbStandartWert
        End Get
        Set(ByVal Value As Boolean)
            mvarbStandartWert = Value
            mbGeändert = True
        End Set
    End Property

    Friend Property bGeändert() As Boolean
        Get
            bGeändert = mbGeändert
        End Get
        Set(ByVal Wert As Boolean)
            mbGeändert = Wert
        End Set
    End Property

End Class

#End If
