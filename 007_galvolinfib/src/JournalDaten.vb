' Reads tax assignment files from the steuer subfolder of a pool directory and totals a period's
' journal bookings into UStVA figures per Kennzahl. General journal operations are handed to a
' file-based or SQL-based implementation chosen at construction. Each constructor stores the pool
' path first and then calls Init, which picks that delegate. berechnesteuern fills three account
' lists through zuordnungenUStVAlesen, then walks the filtered journal rows. It classifies each
' row by those lists or by its account range and tax rate, and adds its amounts to one
' ListUStVA_Kennzahl entry per key; ListUStKonten is the record the lists hold.
Option Explicit On

Imports System.Xml
Imports galvolin.fib.FibuDataset
Imports galvolin.common.ramain
Imports talrevik.central.definitions
Imports talrevik.business.stammdaten
Imports talrevik.central.routines
Imports talrevik.business.fib.rechnungen

''' <summary>
''' Implements iJournaldaten mostly by forwarding to clsJournaldaten, and adds the tax evaluation,
''' which reads its files from filePath itself.
''' </summary>
Public Class JournalDaten
    Implements iJournaldaten
    'liest Files aus dem Ordner G:\....\steuer

    Private Const SUB_PATH As String = "\steuer\"
    ''' <summary>
    ''' Pool root directory; the tax files are read from its steuer subfolder, and Init passes it to
    ''' the file-based delegate.
    ''' </summary>
    Private filePath As String
    Private m_Buchungsjahr As Integer
    Private clsAkt As galvolin.stm.clsAktenroutinen
    Private miFikoBereich As Integer

    ''' <summary>
    ''' Delegate picked once in Init; every forwarding member uses it, so it must be set before any
    ''' of them is called, which all constructors ensure.
    ''' </summary>
    Private clsJournaldaten As iJournaldaten

#Region "Jounaldaten-Delegation"

    Public Property DataCheckErrMsg As Boolean Implements iJournaldaten.DataCheckErrMsg
        Get
            Return clsJournaldaten.DataCheckErrMsg
        End Get
        Set(value As Boolean)
            clsJournaldaten.DataCheckErrMsg = value
        End Set
    End Property

    Public Property afibuds As FibuDataset Implements iJournaldaten.afibuds
        Get
            Return clsJournaldaten.afibuds
        End Get
        Set(value As FibuDataset)
            clsJournaldaten.afibuds = value
        End Set
    End Property

    ''' <summary>
    ''' Only changes filePath for the tax files; the delegate created in Init keeps the path it was
    ''' given at construction.
    ''' </summary>
    Public WriteOnly Property poolPath As String Implements iJournaldaten.poolPath
        Set(value As String)
            filePath = value
        End Set
    End Property

    Public Function listBuchungsjahre(theFilePath As String, Optional iStartJahr As Integer = 0) As String() Implements iJournaldaten.listBuchungsjahre
        Return clsJournaldaten.listBuchungsjahre(theFilePath, iStartJahr)
    End Function

    Public Function journalFillBinary(ByVal theBuchungsjahr As String, Optional bDatasetLöschen As Boolean = True, Optional bDatenprüfen As Boolean = False, Optional bKeineMeldungOhneFehler As Boolean = True, Optional Gruppensumme As clsFunktionen.eJournalGruppensummen = clsFunktionen.eJournalGruppensummen.Keine, Optional sAlternativerPoolPath As String = "") As Boolean Implements iJournaldaten.journalFillBinary
        Return clsJournaldaten.journalFillBinary(theBuchungsjahr, bDatasetLöschen, bDatenprüfen, bKeineMeldungOhneFehler, Gruppensumme, sAlternativerPoolPath)
    End Function

    ''' <summary>
    ''' Always builds a fresh JournaldatenFile here, whichever delegate Init chose.
    ''' </summary>
    Public Function bildeneueJournalrow(myDataRow As JournalTabRow, mylines() As String, mylineNumber As Integer, theBuchungsjahr As String, bDatenprüfen As Boolean, sAlternativerPoolPath As String) As JournalTabRow
        Dim fileD As New JournaldatenFile
        Return fileD.bildeneueJournalrow(myDataRow, mylines, mylineNumber, theBuchungsjahr, bDatenprüfen, sAlternativerPoolPath)
    End Function

#End Region

    ''' <summary>
    ''' The SQL implementation is chosen only when the runtime reports the conversion state that
    ''' allows SQL and the caller has not switched SQL off; otherwise the file implementation
    ''' receives the current filePath, which is why every constructor sets filePath before calling
    ''' Init.
    ''' </summary>
    Private Sub Init(Optional SQLAbgeschaltet As Boolean = False)
        If galvolin.common.ramain.RARuntime.Instance.RAbWelcherKonvertierungsStand(galvolin.common.contracts.Konvertierungsstand.Version05LauffähigSQL) And Not SQLAbgeschaltet Then
            clsJournaldaten = New JournaldatenSQL
        Else
            clsJournaldaten = New JournaldatenFile(Me.filePath)
        End If
    End Sub

    Public Sub New(aPoolPath As String)
        filePath = aPoolPath

        Init()
    End Sub

    ''' <summary>
    ''' Takes the pool path from the runtime's current workplace settings.
    ''' </summary>
    Public Sub New()
        filePath = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath
        Init()
    End Sub

    Public Sub New(aPoolPath As String, SQLAbgeschaltet As Boolean)
        filePath = aPoolPath

        Init(SQLAbgeschaltet)
    End Sub
#Region "Steuer-Zuordnung"
    ''' <summary>
    ''' Appends to the three lists passed in and never clears them, so callers should pass empty
    ''' lists; berechnesteuern does. The return value is True on every path, including when none of
    ''' the files exist.
    ''' </summary>
    Public Function zuordnungenUStVAlesen(ByRef NSteuer As List(Of ListUStKonten),
                                          ByRef NSteuer1 As List(Of ListUStKonten),
                                          ByRef Zuordnen As List(Of ListUStKonten),
                                          ByRef nullZuweisung As String
                                          ) As Boolean
        ' Dient zum Finden der Konten, mit denen administrativ Einstellungen für die USt-VA in der Steuer-Übersicht möglich sind.
        ' Gebüchte Konten werden mit diesen Kennzahlen geprüft, um zu schauen ob man hier ein Umatz- oder Vorsteuerbetrag bilden soll.

        Dim Trennzeichen() As String = {vbCrLf}
        Dim asString, Kennzahl, Art As String
        nullZuweisung = Nothing
        Dim us As ListUStKonten

        ' Each line of nsteuer.dat and nsteuer1.dat is one account, stored with an empty Kennzahl
        ' and Art 3.
        If RARuntime.Instance.RAFileExist(filePath & SUB_PATH & "nsteuer.dat") Then
            asString = System.IO.File.ReadAllText(filePath & SUB_PATH & "nsteuer.dat")
            Dim asplit() As String = asString.Split(Trennzeichen, StringSplitOptions.None)
            ' The loop stops before the last split piece: for "4100" & vbCrLf & "4200" & vbCrLf
            ' the split gives "4100", "4200" and an empty piece, and only the first two are read.
            For i = 0 To UBound(asplit) - 1
                us = New ListUStKonten(asplit(i), "", "3")
                NSteuer.Add(us)
            Next
        End If
        If RARuntime.Instance.RAFileExist(filePath & SUB_PATH & "nsteuer1.dat") Then
            asString = System.IO.File.ReadAllText(filePath & SUB_PATH & "nsteuer1.dat")
            Dim asplit() As String = asString.Split(Trennzeichen, StringSplitOptions.None)
            For i = 0 To UBound(asplit) - 1
                us = New ListUStKonten(asplit(i), "", "3")
                NSteuer1.Add(us)
            Next
        End If
        ' zuordnen.dat is read as fixed-width text, four characters per account, matched position
        ' by position to the 18 Kennzahl and Art entries below.
        If RARuntime.Instance.RAFileExist(filePath & SUB_PATH & "zuordnen.dat") Then
            asString = System.IO.File.ReadAllText(filePath & SUB_PATH & "zuordnen.dat")
            Dim j As Integer = 0
            Art = "2|2|2|2|2|2|2|2|2|2|2|5|5|5|5|5|2|2" ' 1 = USt; 2 = Vorsteuer; 5 = Innergemeinschaftlicher Erwerb; 3 = Nicht umsatzsteuerpflichtig; 0 = nicht zugeordnet
            Kennzahl = "41|44|49|43|48|91|89|95|93|94|61|62|63|64|59|69|0%|ZI"
            Do
                ' Kennzahl entries sit three characters apart, Art entries two, accounts four. For
                ' j = 11 the offsets are 33, 22 and 44, which line up with the twelfth entries, 62
                ' and 5. The loop runs j = 0 to 17, one pass per entry.
                Dim kz As String = RARuntime.Instance.RASubString(Kennzahl, CInt(j * 3), 2)
                Dim a = RARuntime.Instance.RASubString(Art, CInt(j * 2), 1)
                us = New ListUStKonten(RARuntime.Instance.RASubString(asString, CInt(j * 4), 4).Trim, kz, a)

                Zuordnen.Add(us)

                j = j + 1
            Loop Until j > 17
        End If
        If RARuntime.Instance.RAFileExist(filePath & SUB_PATH & "kontenListe.xml") Then
            ' Clearing XmlResolver keeps the reader from resolving external resources referenced
            ' by the file.
            Dim myXmlReader As XmlReader = New XmlTextReader(filePath & SUB_PATH & "kontenListe.xml") With {.XmlResolver = Nothing}
            Kennzahl = "0"
            Art = "0"
            Do While (myXmlReader.Read())
                If myXmlReader.NodeType = XmlNodeType.Element Then
                    ' A Kennzeichen element sets the Kennzahl and Art that apply to every
                    ' following Konto element, until the next Kennzeichen. Any Kennzahl not listed
                    ' falls to Art 0.
                    If myXmlReader.Name = "Kennzeichen" Then
                        Kennzahl = myXmlReader.GetAttribute("Kennzahl")
                        Select Case Kennzahl
                            Case "41", "44", "49", "43", "48", "91", "89", "95", "93", "94", "61"
                                Art = "2"
                            Case "62", "63", "64", "59", "69"
                                Art = "5"
                            Case "45", "21"
                                Art = "3"
                            Case "46", "52", "73", "78", "84"
                                Art = "3"
                            Case Else
                                Art = "0"
                        End Select
                    End If
                    ' Only the first four characters of Bezeichner are kept as the account number.
                    ' Kennzahl 21 goes to NSteuer1, 45 to NSteuer, and every other Kennzahl,
                    ' including the initial "0", goes to Zuordnen.
                    If myXmlReader.Name = "Konto" Then
                        If Kennzahl = "21" Then
                            NSteuer1.Add(New ListUStKonten(myXmlReader.GetAttribute("Bezeichner").Substring(0, 4), Kennzahl, Art))
                        ElseIf Kennzahl = "45" Then
                            NSteuer.Add(New ListUStKonten(myXmlReader.GetAttribute("Bezeichner").Substring(0, 4), Kennzahl, Art))
                        Else
                            Zuordnen.Add(New ListUStKonten(myXmlReader.GetAttribute("Bezeichner").Substring(0, 4), Kennzahl, Art))
                        End If
                    End If
                    ' A missing Auswahl attribute compares unequal to "Nothing" and sets
                    ' nullZuweisung back to Nothing, so the last Konto element read decides the
                    ' value.
                    If myXmlReader.Name = "Konto" AndAlso myXmlReader.GetAttribute("Auswahl") <> "Nothing" Then
                        nullZuweisung = myXmlReader.GetAttribute("Auswahl")
                    End If
                End If
            Loop
            myXmlReader.Close()
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns the totals through UStVAList, which is replaced by a new list, so any list the
    ''' caller passed in is not modified.
    ''' </summary>
    Public Function berechnesteuern(fibuds As FibuDataset, datumvon As String, datumbis As String, ByRef UStVAList As List(Of ListUStVA_Kennzahl)) As Boolean
        ' ==== Bereinigen des alten Inhalts ====
        Dim NSteuer As New List(Of ListUStKonten)
        Dim NSteuer1 As New List(Of ListUStKonten)
        Dim Zuordnen As New List(Of ListUStKonten)
        Dim nullZuweisung As String = Nothing

        UStVAList = New List(Of ListUStVA_Kennzahl)

        If Not zuordnungenUStVAlesen(NSteuer, NSteuer1, Zuordnen, nullZuweisung) Then
            Return False
        End If

        ' ==== UST VA Beträge erfassen ===
        Dim z As DataView = fibuds.JournalTab.DefaultView
        Dim sMwStKey As String
        ' Setting the filter on DefaultView changes the table's shared default view, which stays
        ' filtered after return. Account and date bounds are compared as text, so datumvon and
        ' datumbis must be in the same text form as the datum column.
        z.RowFilter = "((sako>='4000' and sako<'5000') or (sako>='8000' and sako<'9000')) and datum>='" & datumvon & "' and datum<='" & datumbis & "'"
        'for each dieser buchung
        For dsRowCount = 0 To z.Count - 1
            Dim jtr As JournalTabRow = CType(z(dsRowCount).Row, JournalTabRow)
            Dim bNSteuer, bNSteuer1, bNZuorden As Boolean
            ' The lists are checked in priority order: an account in NSteuer wins over NSteuer1,
            ' which wins over Zuordnen; only unlisted accounts are classified by range and rate
            ' below.
            bNSteuer = (From st In NSteuer Where st.sUStKonten = jtr.Sako).Count > 0
            bNSteuer1 = (From st In NSteuer1 Where st.sUStKonten = jtr.Sako).Count > 0
            bNZuorden = (From st In Zuordnen Where st.sUStKonten = jtr.Sako).Count > 0
            sMwStKey = String.Empty
            Dim sKennzahl As String = String.Empty
            Dim sSteuerText As String = String.Empty
            Dim iArt As clsFunktionen.eArtSteuer
            If bNSteuer Then
                sMwStKey = "45"
                sKennzahl = "45"
                sSteuerText = "Übrige nicht steuerbare Umsätze"
                iArt = clsFunktionen.eArtSteuer.NichtSteuerbar
            ElseIf bNSteuer1 Then
                sMwStKey = "21"
                sKennzahl = "21"
                sSteuerText = "Nicht steuerbare sonstige Leistungen"
                iArt = clsFunktionen.eArtSteuer.NichtSteuerbar
            ElseIf bNZuorden Then
                ' Only the first Zuordnen entry for the account counts; its Kennzahl is also the
                ' aggregation key.
                Dim uk As ListUStKonten = (From st In Zuordnen Where st.sUStKonten = jtr.Sako).ToList()(0)
                sMwStKey = uk.sKennzahl
                sKennzahl = uk.sKennzahl
                iArt = uk.iArt
                uk = Nothing
                Select Case sKennzahl
                    Case "41", "43", "44", "48", "49"
                        sSteuerText = "Steuerfreie Umsätze"
                    Case "62"
                        sSteuerText = "Einfuhrumsatzsteuer"
                    Case "46"
                        sSteuerText = "Steuerpflichtige sonstige Leistungen eines im übrigen Gemeinschaftsgebiet ansässigen Unternehmers (§ 13b Abs. 1 UStG)"
                    Case "59"
                        sSteuerText = "Vorsteuerabzug für innergemeinschaftliche Liefewrung neuer Fahrzeuge außerhalb eines Unternehmens (§ 2a UStG) " & _
                            "sowie von Kleinunternehmen im Sinne des § 19 Abs. 1 UStG (§ 15 Abs. 4a UStG)"
                    Case "63"
                        sSteuerText = "Vorsteuerbeträge, die nach allgemeinen Durchschnittssätzen berechnet sind (§§ 23 und 23a UStG)"
                    Case Else
                        sSteuerText = "Innergemeinschaftliche Erwerbe"
                End Select
            Else
                ' Vorsteuer accounts with no assignment entry are collected under key V with
                ' Kennzahl 66.
                Select Case CInt(jtr.Sako)
                    Case 4000 To 4999
                        Dim vs = (From st In Zuordnen Where st.sUStKonten = jtr.Sako)
                        If vs.Count > 0 Then
                            sKennzahl = vs(0).sKennzahl
                            sMwStKey = "V"
                            sMwStKey &= sKennzahl
                        Else
                            sKennzahl = "66"
                            sMwStKey = "V"
                        End If
                        sSteuerText = "Vorsteuer"
                        iArt = clsFunktionen.eArtSteuer.Vorsteuer
                    Case 8000 To 8999
                        ' The rate is compared as text with a decimal comma. A row with "19,00"
                        ' gets Kennzahl 81, key "U19,00" and the text "Umsätze zu 19,00% MwSt".
                        Select Case jtr.MwStSatz
                            Case "100,00"
                                sKennzahl = "65"
                            Case "19,00"
                                sKennzahl = "81"
                            Case "7,00"
                                sKennzahl = "86"
                            Case "0,00"
                                ' For 0,00 the Auswahl value from kontenListe.xml takes
                                ' precedence. Otherwise, if the seventeenth zuordnen.dat field
                                ' holds "j", the eighteenth field is used as the Kennzahl.
                                If nullZuweisung IsNot Nothing Then
                                    sKennzahl = nullZuweisung
                                ElseIf Zuordnen.Count >= 17 AndAlso Zuordnen(16).sUStKonten.ToString.Trim.ToLower = "j" Then
                                    sKennzahl = Zuordnen(17).sUStKonten.ToString.Trim
                                End If
                            Case Else
                                sKennzahl = "35"
                        End Select
                        If sKennzahl = "35" Then
                            sMwStKey = "U99"
                            sSteuerText = "Umsätze sonstiger Prozentsatz"
                            ' Writes back to the journal row itself: other rates have their rate
                            ' cleared and 65 is set to "100,00" in the dataset, and the new entry
                            ' below is created with that changed rate.
                            jtr.MwStSatz = String.Empty
                        ElseIf sKennzahl = "65" Then
                            sMwStKey = "U9A"
                            sSteuerText = "Nachsteuer auf versteuerte Anzahlungen"
                            jtr.MwStSatz = "100,00"
                        Else
                            sMwStKey = "U" & jtr.MwStSatz
                            sSteuerText = "Umsätze zu " & jtr.MwStSatz & "% MwSt"
                        End If
                        iArt = clsFunktionen.eArtSteuer.Umsatzsteuer
                    Case Else

                End Select
            End If
            ' Neue Kennzahl erfassen
            If UStVAList.FindAll(Function(c) c.sSort = sMwStKey).Count = 0 Then
                ' A new entry is created only for the first row with a given key, so it carries
                ' that row's tax rate and text.
                Dim umsteu As New ListUStVA_Kennzahl(sSteuerText, jtr.MwStSatz, sMwStKey, iArt, sKennzahl)
                UStVAList.Add(umsteu)
                umsteu = Nothing
            End If
            ' Every row adds its MwStBetrag to the entry whose sSort matches the key just used.
            UStVAList.FindAll(Function(c) c.sSort = sMwStKey).ToArray()(0).dSteuer += jtr.MwStBetrag

            ' These Kennzahlen total expenses minus income, all others income minus expenses. A
            ' row with 100 income net and 0 expense net adds 100 under 81 but -100 under 94.
            Select Case sKennzahl
                Case "94", "95", "89", "91", "93" _
                    , "46", "52", "73", "78", "84"
                    UStVAList.FindAll(Function(c) c.sSort = sMwStKey).ToArray()(0).dUmsatz += -jtr.Einnahmenetto + jtr.Ausgabenetto
                Case Else
                    UStVAList.FindAll(Function(c) c.sSort = sMwStKey).ToArray()(0).dUmsatz += jtr.Einnahmenetto - jtr.Ausgabenetto
            End Select

        Next
        Return True
    End Function
#End Region

End Class

''' <summary>
''' Holds one account number with its Kennzahl and Art.
''' </summary>
Public Class ListUStKonten

    Private m_sUStKonten As String
    Private m_iArt As clsFunktionen.eArtSteuer
    Private m_sKennzahl As String

    Public Property sUStKonten As String
        Get
            Return m_sUStKonten
        End Get
        Set(value As String)
            m_sUStKonten = value
        End Set
    End Property

    Public Property sKennzahl As String
        Get
            Return m_sKennzahl
        End Get
        Set(value As String)
            m_sKennzahl = value
        End Set
    End Property

    Public Property iArt As clsFunktionen.eArtSteuer
        Get
            Return m_iArt
        End Get
        Set(value As clsFunktionen.eArtSteuer)
            m_iArt = value
        End Set
    End Property

    Public Sub New(ByVal UStKonto As String, ByVal Kennzahl As String, ByVal Art As String)
        m_sUStKonten = UStKonto
        m_sKennzahl = Kennzahl
        ' CInt throws InvalidCastException for non-numeric text. Art values from the files map to
        ' eArtSteuer by number.
        m_iArt = CInt(Art)
    End Sub

    ''' <summary>
    ''' Without a Kennzahl the entry is treated as Vorsteuer.
    ''' </summary>
    Public Sub New(ByVal UStKonto As String)
        m_sUStKonten = UStKonto
        m_sKennzahl = String.Empty
        m_iArt = clsFunktionen.eArtSteuer.Vorsteuer
    End Sub
End Class
