' Keeps the booking rows of a client file's account ledger as a bindable list and adds computed
' balance and summary rows. The constructor picks an SQL or a file backend for _AktoList and
' passes it this list. Fill runs the backend, and AddSaldenRows then appends DM/Euro transition
' rows, the closing balance, open advance invoices, VAT-distribution text and fee-turnover text.
' All of these are computed by GetSalden and GetSaldo over the rows now in the list.
' GesamtsaldenAktualisieren fills each booked file in turn and adds its balances to the running
' claim/credit totals. CompareVB6Net checks filled rows field by field against a COM recordset and
' collects statistics that TestReport prints.
Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.Generic
Imports galvolin.fib.Finanzbuchhaltung.vb6
Imports galvolin.stm

Namespace Aktenkonto

    ''' <summary>
    ''' The XmlRoot attribute makes XML serialization use the element name "Buchungen" for the whole
    ''' list.
    ''' </summary>
    <System.Xml.Serialization.XmlRoot("Buchungen")>
    Public Class clsAktoList
        Inherits System.ComponentModel.BindingList(Of clsAktoListItem)
        Implements IAktoList, IDisposable


        ''' <summary>
        ''' Raised once per file in range mode of Fill, with the file number and the share of files
        ''' finished so far.
        ''' </summary>
        Public Delegate Sub FilledEventHandler(ByVal sAktenNr As String, iPercent As Integer)
        ''' <summary>
        ''' Raised by range mode of Fill at 0, 33, 66 and 100 percent, each with a status text.
        ''' </summary>
        Public Delegate Sub ProgressEventHandler(ByVal iPercent As Integer, ByVal sStatusText As String)
        ''' <summary>
        ''' Raised by CreateSaldenItem for each balance row it builds, and by
        ''' GesamtsaldenAktualisieren with the totals when Hidden is set.
        ''' </summary>
        Public Delegate Sub SaldenBerechnetEventHandler(ByVal Salden As clsSalden)
        Public Event ReadingFile(ByVal sFile As String) Implements IAktoList.ReadingFile
        Public Event AddingAkte(ByVal sAkte As String) Implements IAktoList.AddingAkte

        ''' <summary>
        ''' Each item goes through Add, so ListChanged fires once per item rather than once for the
        ''' batch.
        ''' </summary>
        Public Sub AddRange(ByVal items As IEnumerable(Of clsAktoListItem))
            For Each item As clsAktoListItem In items
                Me.Add(item)
            Next
        End Sub
        Public Event Ready(ByVal iCount As Integer) Implements IAktoList.Ready
        Public Event Testing(ByVal sAkte As String, ByVal iCurrent As Integer, ByVal iCount As Integer) Implements IAktoList.Testing
        Public Event SaldenBerechnet As SaldenBerechnetEventHandler
        Public Event Filled As FilledEventHandler
        Public Event Progress As ProgressEventHandler

        ''' <summary>
        ''' The backend gets Me in its constructor, and Fill reads Me.Count right after
        ''' _AktoList.Fill. WithEvents wires the backend's events to the handlers near the end of
        ''' the class, which raise them again from this class.
        ''' </summary>
        Private WithEvents _AktoList As IAktoList
        ''' <summary>
        ''' The SQL backend is used only when the runtime reports the in-place SQL conversion state;
        ''' in every other case the file backend is used.
        ''' </summary>
        Public Sub New()
            MyBase.New()

            If RAMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.LInPlaceSql) Then
                _AktoList = New clsAktoListSQL(Me)
            Else
                _AktoList = New clsAktoListFile(Me)
            End If

        End Sub
        ''' <summary>
        ''' Passing True forces the file backend even when SQL is available. The flag is also kept
        ''' for the OPFunktionen instances created in getVRgFromOP.
        ''' </summary>
        Public Sub New(ByVal bSQlAbgeschalten As Boolean)
            MyBase.New()

            m_bSqlAbgeschalten = bSQlAbgeschalten

            ' VB And does not short-circuit, so RAbWelcherKonvertierungsStand is always called,
            ' even when bSQlAbgeschalten is True.
            If RAMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.LInPlaceSql) And Not bSQlAbgeschalten Then
                _AktoList = New clsAktoListSQL(Me)
            Else
                _AktoList = New clsAktoListFile(Me)
            End If

        End Sub
        ''' <summary>
        ''' Same choice as above; the alternate data path is handed on to whichever backend is
        ''' created.
        ''' </summary>
        Public Sub New(ByVal bSQlAbgeschalten As Boolean, ByVal alternativerDatenPath As String)
            MyBase.New()

            m_bSqlAbgeschalten = bSQlAbgeschalten

            If RAMain.RAbWelcherKonvertierungsStand(Konvertierungsstand.LInPlaceSql) And Not bSQlAbgeschalten Then
                _AktoList = New clsAktoListSQL(Me, alternativerDatenPath)
            Else
                _AktoList = New clsAktoListFile(Me, alternativerDatenPath)
            End If

        End Sub

        ''' <summary>
        ''' Builds the default backend, sets the filter's start file number and fills at once. If
        ''' the filter's bis value is empty, Fill takes its single-file branch.
        ''' </summary>
        Public Sub New(sAkte As String)
            Me.New
            Filter.sAktenNr.von = sAkte
            Fill
        End Sub
        ''' <summary>
        ''' Shortcut to the runtime singleton, used for settings, rounding and user data.
        ''' </summary>
        Private ReadOnly Property RAMain As RARuntime
            Get
                Return RARuntime.Instance
            End Get
        End Property

        ''' <summary>
        ''' Texts of the computed rows. STR_SALDO is the base text of a closing balance when
        ''' CreateSaldenItem gets no text of its own.
        ''' </summary>
        Private Const STR_SALDO As String = "SALDO"
        Private Const STR_SALDO_DM As String = "Endsaldo DM"
        Private Const STR_SALDO_EUR As String = "Anfangssaldo Euro"
        Private Const STR_FOLGE_EUR As String = "(alle folgenden Angaben in Euro)"
        ''' <summary>
        ''' CreateSaldenItem treats this text specially: the row gets no dBetrag and gets a light
        ''' grey background.
        ''' </summary>
        Friend Const STR_SALDO_VJ As String = "Endsalden Vorjahre"
        Private Const STR_VST As String = "Mandant ist vorsteuerabzugsberechtigt"
        Private Const STR_GEB_UMSATZ As String = "Gebührenumsatz"
        Private Const STR_SALDO_VRG As String = "Offene Vorschussrechnungen"
        Private Const STR_SALDO_ZINS As String = "GESAMTFORDERUNG"

        ''' <summary>
        ''' Boundary dates of the currency change. GetSaldo and the fee sums treat rows dated before
        ''' DAT_EUR_AB as DM amounts.
        ''' </summary>
        Friend Const DAT_DM_BIS As DateTime = #12/31/2001#
        Friend Const DAT_EUR_AB As DateTime = #1/1/2002#
        Dim m_bSqlAbgeschalten As Boolean

        ''' <summary>
        ''' DM per euro. DM amounts are divided by it, so 195.583 DM becomes exactly 100 euro.
        ''' </summary>
        Private Const EUR_FAKTOR As Decimal = 1.95583D

        ''' <summary>
        ''' Cache of loaded file objects, filled lazily by FindAktenClass.
        ''' </summary>
        Private _lstAktenClasses As List(Of clsAkte)

        ''' <summary>
        ''' Looks the file number up in the cache with exact string equality. On a miss it loads the
        ''' file with getakte_net by search term. Only a loaded object with a non-Nothing number is
        ''' cached. Otherwise an empty clsAkte is returned without caching, so an unknown number is
        ''' loaded again on every call.
        ''' </summary>
        Friend Function FindAktenClass(sAkte As String) As clsAkte

            If _lstAktenClasses Is Nothing Then _lstAktenClasses = New List(Of clsAkte)

            Dim CAkte As clsAkte = _lstAktenClasses.FirstOrDefault(Function(x) x.sAktennummer.Equals(sAkte))
            If Not CAkte Is Nothing Then
                Return CAkte
            Else
                CAkte = New clsAktenroutinen().getakte_net(sAkte, clsAktenroutinen.raEnumlleseart.LeseSuchbegriff, False)

                If Not CAkte Is Nothing AndAlso Not CAkte.sAktennummer Is Nothing Then
                    _lstAktenClasses.Add(CAkte)
                    Return CAkte
                Else
                    Return New clsAkte
                End If
            End If

        End Function

        ''' <summary>
        ''' Explicit interface implementation that forwards to the Friend method above.
        ''' </summary>
        Private Function IAktoList_FindAktenClass(sAkte As String) As clsAkte Implements IAktoList.FindAktenClass
            Return FindAktenClass(sAkte)
        End Function

        ''' <summary>
        ''' Both the file-name lookup and the list of booked files are answered by the backend
        ''' chosen in the constructor.
        ''' </summary>
        Public Function AktenkontoDateiName(ByRef sAktennummer As String) As String Implements IAktoList.AktenkontoDateiName
            Return _AktoList.AktenkontoDateiName(sAktennummer)
        End Function

        Public Function GetBebuchteAkten() As List(Of String) Implements IAktoList.GetBebuchteAkten
            Return _AktoList.GetBebuchteAkten
        End Function

#Region "Aktenkonto"

#Region "Summen Aktenkontodatei"
        ''' <summary>
        ''' Keeps CompareVB6Net running. A mismatch clears it; the bWorking setter lets the UI clear
        ''' it during DoEvents, which makes the loop ask whether to stop.
        ''' </summary>
        Private _bWorking As Boolean = False
        ''' <summary>
        ''' Starts True. It gates the "vorsteuerabzugsberechtigt" suffix on the closing balance and
        ''' the fee-turnover text in AddSaldenRows.
        ''' </summary>
        Private _bKeinAktenkontoJournal As Boolean = True
        ''' <summary>
        ''' Date key and number handed to clsFunktionen.Verzugszinsen. Interest rows are added only
        ''' when Value is greater than zero, and the value is set through SetParameters.
        ''' </summary>
        Private _VerzugsZinsen As New KeyValuePair(Of Date, Double)

        ''' <summary>
        ''' Running totals of GesamtsaldenAktualisieren, split by sign in AddSalden: Forderung
        ''' totals collect values of zero or less, Guthaben totals collect positive values.
        ''' </summary>
        Public Property cSummeAuslagenForderung As Decimal
        Public Property cSummeAuslagenGuthaben As Decimal
        Public Property cSummeGebührenForderung As Decimal
        Public Property cSummeGebührenGuthaben As Decimal
        Public Property cSummeFremdgeldForderung As Decimal
        Public Property cSummeFremdgeldGuthaben As Decimal
        Public Property cSummeVorschussrechnung As Decimal

        ''' <summary>
        ''' While True, getVRgFromOP reads open items once into _COPFunc and filters them per file,
        ''' instead of reading the open items again for each file.
        ''' </summary>
        Private _bGesamtsaldenAktualisierung As Boolean = False

        ''' <summary>
        ''' Collects the file objects that the Found event of clsAktenlesen reports through
        ''' OnAkteFound.
        ''' </summary>
        Dim _lstAktenFound As List(Of clsAkte)

        ''' <summary>
        ''' The cSumme totals are not reset here, so each call adds onto the values already held.
        ''' Always returns True.
        ''' </summary>
        Public Function GesamtsaldenAktualisieren() As Boolean
            Dim CAktenroutinen As New clsAktenroutinen

            ' Switches getVRgFromOP to its batch mode for the whole run and is reset after the
            ' loop.
            _bGesamtsaldenAktualisierung = True

            Dim lstAktenTouched As List(Of String) = GetBebuchteAkten()

            ' A runtime setting containing this marker switches on sorting of the booked file list
            ' with AktoFileNameComparer.
            If RARuntime.Instance.RADat(283).Contains("22826") Then lstAktenTouched.Sort(New AktoFileNameComparer)

            If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.LInPlaceSql) Then

                ' SQL branch: reads all file master records in the year range through
                ' clsAktenlesen, then processes only those files that also have bookings.
                _lstAktenFound = New List(Of clsAkte)

                Dim Aktenlesen As IAktenlesen = New clsAktenlesen(RARuntime.Instance.RAPlatz.sPoolPath)

                If Aktenlesen.Filter Is Nothing Then Aktenlesen.Filter = New galvolin.stm.clsFilter()

                ' The handler keeps only files with a creation year after 1900 that are not
                ' archived.
                AddHandler Aktenlesen.Found, AddressOf OnAkteFound

                Dim iFirstAktenJahr, iLastAktenJahr As Integer

                CAktenroutinen.AktenDLL_AktenJahrgängeErmitteln(iFirstAktenJahr, iLastAktenJahr)

                ' The read mode is a bit combination of clsAktenroutinen.raEnumlleseart flags.
                Aktenlesen.Filter.lLeseArt = clsAktenroutinen.raEnumlleseart.Nur_Anzahl Or clsAktenroutinen.raEnumlleseart.MitAktennummern Or clsAktenroutinen.raEnumlleseart.OhneLoeschMarkiertePfadCheck

                ' Builds the number range from two-digit years. For example, first and last years
                ' 1998 and 2024 give "1/98" to "99999/24". Substring(2) needs a year of at least
                ' three digits.
                Aktenlesen.Filter.sVonAktennummer = "1/" & iFirstAktenJahr.ToString.Substring(2)
                Aktenlesen.Filter.sBisAktennummer = "99999/" & iLastAktenJahr.ToString.Substring(2)
                Aktenlesen.Filter.bMitAbgelegtenAkten = False

                ' Fill raises Found for each match, so _lstAktenFound is complete when Fill
                ' returns.
                Aktenlesen.Fill()

                ' Each selected file is loaded on its own. Setting Filter.Akte gives the backend
                ' the file object already found, and Unchecked keeps archived files out.
                For Each CAkte As clsAkte In _lstAktenFound.Where(Function(x) lstAktenTouched.Contains(x.sAktennummer))

                    _Filter.sAktenNr.von = CAkte.sAktennummer
                    _Filter.Akte = CAkte
                    _Filter.AktenDetails.eAbgelegt = CheckState.Unchecked

                    _AktoList.Fill()

                    ' Files without rows are skipped. For the others, AddSalden adds the balance
                    ' computed by GetSalden as of today over the rows just loaded.
                    If _AktoList.ListItems.Any Then
                        AddSalden(GetSalden(Date.Today))
                    End If

                Next

            Else

                ' File branch: every booked file is loaded with getakte_net. Files with an empty
                ' number, a creation year of 1900 or earlier, or an archived flag are skipped.
                For Each sAkte As String In lstAktenTouched

                    Dim CAkte As clsAkte = CAktenroutinen.getakte_net(sAkte)

                    If CAkte.sAktennummer.Length > 0 Then

                        ' And evaluates both sides. The condition matches the filter in
                        ' OnAkteFound, so both branches pick the same kind of file.
                        If CAkte.dtAnlagedatum.Year > 1900 And Not CAkte.bAkteIstAbgelegt Then

                            _Filter.sAktenNr.von = sAkte
                            _AktoList.Fill()

                            If _AktoList.ListItems.Any Then
                                AddSalden(GetSalden(Date.Today))
                            End If

                        End If

                    End If

                Next

            End If

            ' Reset after the loop so that later single-file fills read advance invoices per file
            ' again.
            _bGesamtsaldenAktualisierung = False

            ' Hidden decides where the totals go. When it is set, they go to subscribers as a
            ' clsSalden. Otherwise they are written to runtime settings. Claim totals are negated
            ' so they come out positive, and the advance total is made absolute.
            If _Hidden Then

                RaiseEvent SaldenBerechnet(New clsSalden With {.dAuslagen = -cSummeAuslagenForderung, .dGebuehren = -cSummeGebührenForderung, .dFremdgeld = cSummeFremdgeldGuthaben, .dVorschussrng = Math.Abs(cSummeVorschussrechnung)})

            Else

                ' toStringN2 output has its "." removed and "," replaced by ".". A grouped German
                ' value such as 1.234,56 therefore becomes 1234.56.
                RARuntime.Instance.RAWriteDatDollar(10, toStringN2(-cSummeAuslagenForderung).Replace(".", "").Replace(",", "."))
                RARuntime.Instance.RAWriteDatDollar(11, toStringN2(-cSummeGebührenForderung).Replace(".", "").Replace(",", "."))
                RARuntime.Instance.RAWriteDatDollar(12, toStringN2(cSummeFremdgeldGuthaben).Replace(".", "").Replace(",", "."))
                RARuntime.Instance.RAWriteDatDollar(641, toStringN2(Math.Abs(cSummeVorschussrechnung)).Replace(".", "").Replace(",", "."))

            End If


            Return True

        End Function

        ''' <summary>
        ''' Adds one file's balances to the running totals, split by sign. For example, dAuslagen
        ''' -50 goes to cSummeAuslagenForderung and +20 goes to cSummeAuslagenGuthaben. A zero value
        ''' goes to the Forderung side and changes nothing.
        ''' </summary>
        Private Sub AddSalden(salden As clsSalden)

            Dim _dAuslagen As Decimal = salden.dAuslagen
            Dim _dGebuehren As Decimal = salden.dGebuehren
            Dim _dFremdgeld As Decimal = salden.dFremdgeld
            Dim _dVorschussrng As Decimal = salden.dVorschussrng

            If _dAuslagen > 0 Then
                cSummeAuslagenGuthaben += _dAuslagen
            Else
                cSummeAuslagenForderung += _dAuslagen
            End If

            If _dGebuehren > 0 Then
                cSummeGebührenGuthaben += _dGebuehren
            Else
                cSummeGebührenForderung += _dGebuehren
            End If

            If _dFremdgeld > 0 Then
                cSummeFremdgeldGuthaben += _dFremdgeld
            Else
                cSummeFremdgeldForderung += _dFremdgeld
            End If

            ' Advance invoices are added without splitting by sign.
            cSummeVorschussrechnung += _dVorschussrng

        End Sub

        ''' <summary>
        ''' Handler for clsAktenlesen.Found. It keeps a file only if its creation year is after 1900
        ''' and it is not archived.
        ''' </summary>
        Private Sub OnAkteFound(sAktenNr As String, ByRef CAkte As clsAkte, ByRef bMatch As Boolean)
            If CAkte.dtAnlagedatum.Year > 1900 And Not CAkte.bAkteIstAbgelegt Then
                _lstAktenFound.Add(CAkte)
            Else
                Stop
            End If
        End Sub

#End Region


#Region "Aktenkonto in VB.Net testen"

        ''' <summary>
        ''' For each file in lstAkten, fills this list and compares its booking rows, in order, with
        ''' the rows the COM component returns. Returns the number of files processed. An exception
        ''' that the inner handler does not catch ends the loop, and the count reached so far is
        ''' returned.
        ''' </summary>
        Public Function CompareVB6Net(ByRef lstAkten As List(Of String)) As Integer
            Dim z As Integer = 0
            Try

                ' Late-bound COM object created by ProgID. All calls on it and on the recordset
                ' are resolved at run time.
                Dim RAODLLNet As Object = CreateObject("BuchenDLL.clsAltLDLLNeu")

                _bWorking = True

                ' Statistics are reset on every run, and the old log file is deleted so the log
                ' holds only this run.
                _StatsErrors = New SortedList(Of String, Integer)
                _StatsTypes = New SortedList(Of String, Integer)

                If System.IO.File.Exists(_sLogFile) Then System.IO.File.Delete(_sLogFile)

                For Each sAkte As String In lstAkten

                    Filter.sAktenNr.von = sAkte

                    Fill()

                    RaiseEvent Testing(sAkte, z, lstAkten.Count)

                    ' DoEvents lets the UI run; setting bWorking to False there leads to the stop
                    ' question below. Answering No sets the flag again and the run continues.
                    Application.DoEvents()

                    If _bWorking = False Then
                        If MessageBox.Show("Testlauf beenden?", "Frage", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                            Exit For
                        Else
                            _bWorking = True
                        End If
                    End If

                    ' An ADO recordset that Get_AktoBuchungen fills for this file number.
                    Dim RS As Object = CreateObject("ADODB.Recordset")
                    RAODLLNet.Get_AktoBuchungen(sAkte.ToString, RS, "")

                    ' An ADO state of 0 means the recordset is closed. Files without an open
                    ' recordset are counted but not compared.
                    If RS.state <> 0 Then

                        Dim iRowVB6 As Integer = 0

                        ' MoveFirst is called only when there are records, because it fails on an
                        ' empty recordset.
                        If RS.recordcount > 0 Then RS.movefirst()

                        ' iRowVB6 walks this list in step with the recordset, one booking row per
                        ' record.
                        Do While Not RS.eof

                            ' Text and Saldo rows have no matching record, so they are skipped. At
                            ' the end of the list the index stays on the last row so that
                            ' Me(iRowVB6) stays in range.
                            Do While Me(iRowVB6).eType = clsAktoListItem.eAktoItemType.Text Or Me(iRowVB6).eType = clsAktoListItem.eAktoItemType.Saldo
                                iRowVB6 += 1
                                If iRowVB6 = Me.Count Then
                                    iRowVB6 -= 1
                                    Exit Do
                                End If
                            Loop

                            ' The list row that this record is compared with.
                            Dim Buchung As clsAktoListItem = Me(iRowVB6)

                            Try

                                ' Fields are matched by column name to properties of the row. On
                                ' the first difference, _bWorking is cleared and an exception is
                                ' thrown whose message holds both values and whose Source holds
                                ' the row index. Columns with other names are ignored.
                                For Each f In RS.fields

                                    Select Case f.name.ToString

                                        Case "Akte"
                                            If Not Buchung.sAkte.Equals(f.value.ToString) Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.sAkte & System.Environment.NewLine & "VB6: " & f.value.ToString, New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                        Case "Datum"
                                            ' Dates are compared as strings in the current
                                            ' culture, so both sides must format the same way.
                                            If Not Buchung.dtDatum.ToString.Equals(f.value.ToString) Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.dtDatum.ToString & System.Environment.NewLine & "VB6: " & f.value.ToString, New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                        Case "Betrag €"
                                            ' Amounts are compared after both sides are formatted
                                            ' with "N", so for example 12.5 and 12.50 compare
                                            ' equal.
                                            If Not Buchung.dBetrag.ToString("N").Equals(ToFormatedValue(f.value.ToString)) Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.dBetrag.ToString("N") & System.Environment.NewLine & "VB6: " & ToFormatedValue(f.value.ToString), New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                        Case "Text"
                                            If Not Buchung.sText.Equals(f.value.ToString) Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.sText & System.Environment.NewLine & "VB6: " & f.value.ToString, New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                        Case "Auslagen"
                                            If Buchung.dAuslagen.ToString("N").Equals(ToFormatedValue(f.value.ToString)) = False Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.dAuslagen.ToString("N") & System.Environment.NewLine & "VB6: " & ToFormatedValue(f.value.ToString), New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If
                                        Case "Gebühren"
                                            If Not Buchung.dGebuehren.ToString("N").Equals(ToFormatedValue(f.value.ToString)) Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.dGebuehren.ToString("N") & System.Environment.NewLine & "VB6: " & ToFormatedValue(f.value.ToString), New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                        Case "Fremdgeld"
                                            If Not Buchung.dFremdgeld.ToString("N").Equals(ToFormatedValue(f.value.ToString)) Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.dFremdgeld.ToString("N") & System.Environment.NewLine & "VB6: " & ToFormatedValue(f.value.ToString), New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                        Case "Konto"
                                            If Not Buchung.sKonto.Equals(f.value.ToString) Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.sKonto & System.Environment.NewLine & "VB6: " & f.value.ToString, New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                        Case "MwSt %"
                                            If Not Buchung.fMwSt.ToString("N").Equals(ToFormatedValue(f.value.ToString)) Then
                                                _bWorking = False
                                                ' Here the message shows the raw recordset value,
                                                ' while the comparison uses the formatted one.
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.fMwSt.ToString("N") & System.Environment.NewLine & "VB6: " & f.value.ToString, New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                        Case "Feld_8"
                                            If Not Buchung.sBuchArt.Equals(f.value.ToString) Then
                                                _bWorking = False
                                                Throw New Exception("Differenz bei Feld " & f.name.ToString & " in Akte " & sAkte.ToString & " (Zeile " & iRowVB6.ToString & ")" & System.Environment.NewLine & System.Environment.NewLine & "Net: " & Buchung.sBuchArt & System.Environment.NewLine & "VB6: " & f.value.ToString, New Exception(sAkte.ToString)) With {.Source = iRowVB6.ToString}
                                            End If

                                    End Select
                                Next

                                ' Counts booking types by the first two characters of sBuchArt,
                                ' which fails for shorter values. FirstOrDefault on key-value
                                ' pairs returns a pair with a Nothing key when none matches, which
                                ' is what the IsNullOrEmpty test checks.
                                Dim kvp As KeyValuePair(Of String, Integer) = _StatsTypes.FirstOrDefault(Function(x) x.Key.Equals(Buchung.sBuchArt.Substring(0, 2)))
                                If String.IsNullOrEmpty(kvp.Key) Then
                                    _StatsTypes.Add(Buchung.sBuchArt.Substring(0, 2), 1)
                                Else
                                    _StatsTypes(kvp.Key) += 1
                                End If

                            Catch ex As Exception

                                ' Counts differences per file number; rows with a blank number are
                                ' not counted.
                                If Buchung.sAkte.Trim.Length > 0 Then

                                    Dim kvp As KeyValuePair(Of String, Integer) = _StatsErrors.FirstOrDefault(Function(x) x.Key.Equals(Buchung.sAkte))
                                    If String.IsNullOrEmpty(kvp.Key) Then

                                        _StatsErrors.Add(Buchung.sAkte, 1)

                                    Else

                                        _StatsErrors(kvp.Key) += 1

                                    End If

                                End If

                                ' When a log path exists, the message is appended after a line of
                                ' 100 dashes and _bWorking is set again, so the run goes on with
                                ' the next record. Without a log path the exception is rethrown,
                                ' and the outer Catch ends the run.
                                If _sLogFile.Length > 0 Then
                                    _bWorking = True
                                    System.IO.File.AppendAllText(_sLogFile, vbCrLf & New String("-"c, 100) & vbCrLf & ex.Message)
                                Else
                                    Throw ex
                                End If

                            End Try

                            ' Moves to the next list row and the next record together.
                            iRowVB6 += 1
                            RS.movenext()
                        Loop

                    End If

                    ' Each recordset is released at once, and the list is cleared before the next
                    ' file is filled.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(RS)
                    z += 1

                    Me.Clear()
                Next

                System.Runtime.InteropServices.Marshal.ReleaseComObject(RAODLLNet)

                _bWorking = False
                ' Ready carries the number of requested files, not the number processed.
                RaiseEvent Ready(lstAkten.Count())

            Catch ex As Exception

            End Try

            Return z
        End Function

        Private _StatsErrors As SortedList(Of String, Integer)
        Private _StatsTypes As SortedList(Of String, Integer)
        ''' <summary>
        ''' Log file of the test run, placed in the workstation's log directory.
        ''' </summary>
        Private _sLogFile As String = System.IO.Path.Combine(RARuntime.Instance.RAPlatz.LogfilePath, "AltL.log")

        ''' <summary>
        ''' Needs a prior CompareVB6Net call, because both statistics lists are Nothing until then.
        ''' </summary>
        Public ReadOnly Property TestReport As List(Of String)
            Get
                Dim lst As New List(Of String)

                lst.Add("Fehlerstatistik:")
                ' Gives the total number of differences and the number of files that had at least
                ' one.
                lst.Add(_StatsErrors.Select(Function(p) p.Value).Sum.ToString & " Fehler in " & _StatsErrors.Count.ToString & " Akten.")

                lst.Add(String.Empty)
                lst.Add("Buchungsartenstatistik:")

                Dim cBuchArten As New clsBuchungsArten(eBuchungsartenView.bvAlle)
                For Each p As KeyValuePair(Of String, Integer) In _StatsTypes

                    ' Pads each count with dots to a width of ten characters. For example, a count
                    ' of 42 gives "42 ........ " followed by the two-character type key and its
                    ' text from clsBuchungsArten.
                    lst.Add(p.Value & " " & New String("."c, 10 - (p.Value.ToString.Length)) & " " & p.Key & " " & cBuchArten(p.Key).sText)

                Next

                lst.Add(String.Empty)
                lst.Add("Logfile: " & _sLogFile)

                Return lst
            End Get
        End Property

        ''' <summary>
        ''' Normalizes a recordset value for comparison. An empty value or "%" becomes zero, and a
        ''' leading "--" or "*" is dropped. The rest is parsed as a Decimal in the current culture
        ''' and formatted with "N". Any other text that does not parse throws.
        ''' </summary>
        Private Function ToFormatedValue(sValue As String) As String
            If sValue.Length = 0 Then
                sValue = Decimal.Zero.ToString
            ElseIf sValue.StartsWith("--") Then
                sValue = sValue.Substring(2)
            ElseIf sValue.StartsWith("*") Then
                sValue = sValue.Substring(1)
            ElseIf sValue.Equals("%") Then
                sValue = Decimal.Zero.ToString
            End If
            Return Decimal.Parse(sValue).ToString("N")
        End Function

        ''' <summary>
        ''' Lets the UI clear the flag during a test run so that the run asks whether to stop.
        ''' </summary>
        Public Property bWorking As Boolean
            Get
                Return _bWorking
            End Get
            Set(value As Boolean)
                _bWorking = value
            End Set
        End Property
#End Region

#Region "Laufzeitbibliothek aufrufen"
        Public Function AltlDllNeu(sAktennummer As String, values() As Decimal, iInfo As Integer, iMwStAusweis As Integer, Optional sVonDatum As String = "", Optional sBisdatum As String = "") As Integer

            MessageBox.Show(New NotImplementedException().Message, "Funktion: AltlDllNeu", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Function

        Public Function AltlDll(sAktennummer As String, oGrd As Object, values() As Decimal) As Integer

            MessageBox.Show(New NotImplementedException().Message, "Funktion: AltlDll", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Function
#End Region

#Region "Umschlüsselungs-Array abrufen"
        Public Sub GetUmstellungsArray(ByRef cArrayDM() As Decimal, ByRef cArrayEURO() As Decimal)

            MessageBox.Show(New NotImplementedException().Message, "Funktion: GetUmstellungsArray", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Sub
#End Region

#Region "Aktenkonto drucken"
        Public Function Aktenkontodrucken(sAktennummer As String, sAufrufer As String) As Integer
            MessageBox.Show(New NotImplementedException().Message, "Funktion: Aktenkontodrucken", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Function

        Public Function AktenkontodruckenInBriefDatei(sAktennummer As String, sAufrufer As String) As Integer
            MessageBox.Show(New NotImplementedException().Message, "Funktion: AktenkontodruckenInBriefDatei", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Function
#End Region

#End Region

#Region "Disposable Pattern"
        Private disposedValue As Boolean

        ''' <summary>
        ''' Clears the rows on the first call; later calls do nothing.
        ''' </summary>
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                Me.Clear()
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der Methode "Dispose(disposing As Boolean)" weiter oben ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

#Region "Aktenkonto"
        ''' <summary>
        ''' Backend events are raised again from this class, so subscribers see the same event
        ''' sequence whatever backend was chosen.
        ''' </summary>
        Private Sub _AktoList_AddingAkte(sAkte As String) Handles _AktoList.AddingAkte
            RaiseEvent AddingAkte(sAkte)
        End Sub

        Private Sub _AktoList_ReadingFile(sFile As String) Handles _AktoList.ReadingFile
            RaiseEvent ReadingFile(sFile)
        End Sub

        Private Sub _AktoList_Ready(iCount As Integer) Handles _AktoList.Ready
            RaiseEvent Ready(iCount)
        End Sub

        Private Sub _AktoList_Testing(sAkte As String, iCurrent As Integer, iCount As Integer) Handles _AktoList.Testing
            RaiseEvent Testing(sAkte, iCurrent, iCount)
        End Sub

        ''' <summary>
        ''' Returns the list under the BindingList. Changes made through it do not raise
        ''' ListChanged.
        ''' </summary>
        Public ReadOnly Property ListItems As List(Of clsAktoListItem) Implements IAktoList.ListItems
            Get
                Return Me.Items
            End Get
        End Property

        Public Function CheckDataSource(ByRef text As String, ByRef icon As MessageBoxIcon) As Integer Implements IAktoList.CheckDataSource
            Return _AktoList.CheckDataSource(text, icon)
        End Function

        ''' <summary>
        ''' Only the first value is read, and only if its runtime type is exactly KeyValuePair(Of
        ''' Date, Double); other values are ignored. A Nothing first value fails at GetType.
        ''' </summary>
        Public Sub SetParameters(ParamArray values() As Object)
            If values.Length > 0 Then
                If values(0).GetType.Equals(GetType(KeyValuePair(Of Date, Double))) Then _VerzugsZinsen = values(0)
            End If
        End Sub

        Public Function SaveChanges(lstChanged As List(Of clsAktoListItem)) As Integer Implements IAktoList.SaveChanges
            Return _AktoList.SaveChanges(lstChanged)
        End Function

#End Region

#Region "Eigenschaften & Variable"

        ''' <summary>
        ''' Snapshot of all rows while a type filter is active. It is Nothing when no filter is
        ''' active.
        ''' </summary>
        Private _lstOriginal As List(Of clsAktoListItem)

        ''' <summary>
        ''' Booking types that count as fee turnover even when their fee is not positive. Contains
        ''' compares exactly, so "R*" matches only that literal key.
        ''' </summary>
        Private _gebuehrenUmsatzTypes() As String = {"R*", "4*", "3*", "4g", "60", "xx", "h*", "5m", "7m", "6m"}

        ''' <summary>
        ''' Assigning through the Filter setter rewires the PropertyChanged handler to the new
        ''' filter object.
        ''' </summary>
        Private WithEvents _Filter As New Fibu.clsFilter

        Public Property Filter As Fibu.clsFilter
            Get
                Return _Filter
            End Get
            Set(value As Fibu.clsFilter)
                _Filter = value
            End Set
        End Property

        ''' <summary>
        ''' Runs on every filter property change. With type None the snapshot is put back and
        ''' dropped. With any other type, a snapshot is taken once and only rows of that type are
        ''' shown. Switching between types therefore always works from the full set.
        ''' </summary>
        Private Sub _Filter_PropertyChanged() Handles _Filter.PropertyChanged

            If _Filter.Spezial.eAktoType = clsAktoListItem.eAktoItemType.None Then

                If _lstOriginal IsNot Nothing Then

                    Me.Clear()
                    For Each Buchung As clsAktoListItem In _lstOriginal
                        Me.Add(Buchung)
                    Next
                    _lstOriginal.Clear()
                    _lstOriginal = Nothing

                End If

            Else

                If _lstOriginal Is Nothing Then
                    _lstOriginal = New List(Of clsAktoListItem)
                    _lstOriginal.AddRange(Me.Items)
                End If

                Me.Clear()
                For Each Buchung As clsAktoListItem In _lstOriginal.Where(Function(x) x.eType = _Filter.Spezial.eAktoType)
                    Me.Add(Buchung)
                Next

            End If

        End Sub

        ''' <summary>
        ''' Bit flags that can be combined with Or. AddSaldenRows tests each bit on its own.
        ''' </summary>
        Public Enum eView
            aktDefault = &H0
            aktSalden = &H1
            aktKtoAbgl = &H2
            aktKorrInfo1916 = &H4
        End Enum

        ''' <summary>
        ''' Read by AddSaldenRows to decide whether to expand reconciliation rows, turn rows into
        ''' running totals, or add the VAT correction row.
        ''' </summary>
        Private _View As eView

        Public Property View As eView
            Get
                Return _View
            End Get
            Set(value As eView)
                _View = value
            End Set
        End Property

        ''' <summary>
        ''' Open-item reader for batch mode. It is created on first use and then kept for later
        ''' batch runs of this instance.
        ''' </summary>
        Private _COPFunc As galvolin.fib.OPliste.OPFunktionen = Nothing

#End Region

#Region "Aktenkonto füllen"
        ''' <summary>
        ''' Two modes. With a bis file number, every booked file in the von–bis range is filled in
        ''' turn into this same list. Without one, only the file given by von is filled.
        ''' </summary>
        Public Sub Fill() Implements IAktoList.Fill

            ' Range mode: the backend is called once per file, each file's rows are trimmed to the
            ' date range, and balance rows are added after them.
            If _Filter.sAktenNr.bis IsNot Nothing AndAlso _Filter.sAktenNr.bis.Length > 0 Then

                RaiseEvent Progress(0, "Lese bebuchte Aktenkonten ...")

                Dim lstAkten As New List(Of AktenNr)
                For Each sAkte As String In GetBebuchteAkten()
                    lstAkten.Add(New AktenNr(sAkte))
                Next

                RaiseEvent Progress(33, "Lese bebuchte Aktenkonten - OK")

                ' Compares AktenNr.dSortvalue against the bounds. The +0.99 on the upper bound
                ' also keeps files whose value lies up to 0.99 above that of bis.
                lstAkten = lstAkten.FindAll(Function(x) x.dSortvalue >= New AktenNr(_Filter.sAktenNr.von).dSortvalue And x.dSortvalue <= New AktenNr(_Filter.sAktenNr.bis).dSortvalue + 0.99)
                lstAkten.Sort()

                RaiseEvent Progress(66, "Lese Aktenkonten (" & lstAkten.Count & ") ...")

                Dim z As Integer = 1
                Dim sVonAkte As String = _Filter.sAktenNr.von

                ' With more than 50 files, open advance invoices are read in one batch through
                ' _COPFunc.
                If lstAkten.Count > 50 Then _bGesamtsaldenAktualisierung = True

                'Das dauert sehr lange!!!

                For Each AktenNr In lstAkten

                    ' The filter is briefly set to each file so that the backend reads just that
                    ' file. It is restored after the loop.
                    _Filter.sAktenNr.von = AktenNr.sAktenNr

                    _AktoList.Fill()

                    ' The index advances only when a row is kept, because RemoveAt shifts the
                    ' following rows down.
                    Dim i As Integer = 0
                    Do While i < Me.Count
                        If Me(i).dtDatum < _Filter.dtDatum.von Or Me(i).dtDatum > _Filter.dtDatum.bis Then
                            Me.RemoveAt(i)
                        Else
                            i += 1
                        End If
                    Loop

                    ' Balance rows are added only for files that still have rows after the date
                    ' trim.
                    If Me.Count > 0 Then AddSaldenRows()

                    ' Hidden is set from each file in turn, so only the last file's result remains
                    ' after the loop.
                    If _Filter.Spezial.OhneBuchung > Date.MinValue Then
                        Dim bExists = Me.ToList.Exists(Function(x) x.dtDatum >= _Filter.Spezial.OhneBuchung)
                        _Hidden = bExists
                    End If

                    ' Integer percent. For example, the 3rd of 8 files gives 300 \ 8 = 37.
                    RaiseEvent Filled(AktenNr.sAktenNr, z * 100 \ lstAkten.Count)
                    z += 1

                Next

                ' From here on, getVRgFromOP reads open items per file again.
                _bGesamtsaldenAktualisierung = False

                _Filter.sAktenNr.von = sVonAkte

                RaiseEvent Progress(100, "Lese Aktenkonten (" & lstAkten.Count & ") - OK")

            Else

                ' Single-file mode: an empty ledger still gets a separator and a zero balance row
                ' dated today, so a view never shows an empty account.
                _AktoList.Fill()

                If Me.Count = 0 Then

                    Me.Add(New clsAktoListItem(Me) With {.eType = clsAktoListItem.eAktoItemType.SaldoTrenner})
                    Me.Add(New clsAktoListItem(Me) With {.eType = clsAktoListItem.eAktoItemType.Saldo, .dtDatum = Today, .sText = STR_SALDO, .dAuslagen = 0, .dGebuehren = 0, .dFremdgeld = 0})

                Else
                    AddSaldenRows()
                End If

                ' A snapshot left from an earlier type filter is dropped, so it cannot replace the
                ' fresh rows.
                _lstOriginal = Nothing

            End If

        End Sub

        ''' <summary>
        ''' Set by range mode of Fill. GesamtsaldenAktualisieren reads it to choose between raising
        ''' an event and writing runtime settings.
        ''' </summary>
        Dim _Hidden As Boolean

        Public Property Hidden As Boolean
            Get
                Return _Hidden
            End Get
            Set(value As Boolean)
                _Hidden = value
            End Set
        End Property

        Public Function Save() As Integer Implements IAktoList.Save
            Return _AktoList.Save()
        End Function

        ''' <summary>
        ''' Appends the computed rows after the loaded bookings. The order of the steps matters:
        ''' later rows use GetSalden over the rows already in the list, and the correction row is
        ''' inserted at the index saved before the separator.
        ''' </summary>
        Friend Sub AddSaldenRows()

            Dim i As Integer

            ' The DM closing row and euro opening row are inserted at the count of pre-euro rows.
            ' This puts them in the right place only when the rows are sorted by date.
            Dim cnt As Integer = (From p As clsAktoListItem In Me.Items Where p.dtDatum < DAT_EUR_AB).Count

            If cnt > 0 Then
                Me.Insert(cnt + 0, CreateSaldenItem(DAT_DM_BIS, STR_SALDO_DM, Nothing))
                Me.Insert(cnt + 1, CreateSaldenItem(DAT_EUR_AB, STR_SALDO_EUR, Nothing))
                Me.Insert(cnt + 2, New clsAktoListItem(Me) With {.eType = clsAktoListItem.eAktoItemType.Text, .sText = STR_FOLGE_EUR, .eFontStyle = FontStyle.Bold})
            End If

            ' Reconciliation view: each row's reconciliation bookings are inserted right after it,
            ' and the index skips past them.
            If (View And eView.aktKtoAbgl) = eView.aktKtoAbgl Then

                i = 0
                Do While i < Me.Count

                    Dim SALDO_ As clsAktoListItem = Me(i)

                    For Each BUCHUNG As clsAktoListItem In SALDO_.arrKtoAbgl
                        Me.Insert(i + 1, BUCHUNG)
                        i += 1
                    Next

                    ' After the bookings are in the list, they are cleared from the row. GetSaldo
                    ' adds both the list rows and arrKtoAbgl, so otherwise they would be counted
                    ' twice.
                    SALDO_.ClearKtoAbgl()

                    i += 1
                Loop

            End If

            ' Index of the separator that comes next; the correction row below is inserted at this
            ' position, before the separator.
            i = Me.Count

            Me.Add(New clsAktoListItem(Me) With {.eType = clsAktoListItem.eAktoItemType.SaldoTrenner})

            Dim SALDO As clsSalden = New clsSalden

            ' SALDO is passed ByRef and receives the balance computed for today, which the rows
            ' below reuse.
            Me.Add(CreateSaldenItem(Today, String.Empty, SALDO))

            ' And binds tighter than AndAlso, so this reads A AndAlso (B <> 0 And flag), and the
            ' Nothing check still guards the participant lookup.
            If Me.Items.Item(0).CAkte IsNot Nothing AndAlso Me.Items.Item(0).CAkte.colAktenbeteiligte.LiefereBeteiligten(RABeteiligtenArt.Mandanten, 1).yVorsteuerabzug <> 0 And _bKeinAktenkontoJournal Then Me.Items.Last.sText &= " (vorsteuerabzugsberechtigt)"

            ' Adds the open-advance-invoice row only when runtime setting 642 contains "B" and the
            ' amount is not zero.
            If RAMain.RADat(642).Contains("B") And SALDO.dVorschussrng <> 0 Then

                Me.Add(New clsAktoListItem(Me) With {.eType = clsAktoListItem.eAktoItemType.Saldo, .sText = STR_SALDO_VRG, .dGebuehren = SALDO.dVorschussrng})

            End If

            ' Interest is computed on the total of expenses, fees and third-party money.
            If _VerzugsZinsen.Value > 0 Then
                clsFunktionen.Verzugszinsen(Me, SALDO.dGesamt, _VerzugsZinsen.Key, _VerzugsZinsen.Value)
            End If

            ' Empty unless fees exist at two or more VAT rates. The text is then added as a single
            ' Text row.
            Dim sMwStVerteilung As String = CreateMwStVerteilungText()

            If sMwStVerteilung.Length > 0 Then

                Me.Add(New clsAktoListItem(Me) With {.sText = sMwStVerteilung, .eType = clsAktoListItem.eAktoItemType.Text})

                If Not RAMain.RADat(283).Contains("37395") Then

                    '************ 2020 Corona Steuerhilfe / Mitteilung 808 vom 19.05.2020 ****************************************
                    If (View And eView.aktKorrInfo1916) = eView.aktKorrInfo1916 Then
                        ' Runs only when the distribution has both a 16% fee claim and a 19% fee
                        ' credit. Each line's leading amount, up to its first space, is parsed in
                        ' the current culture.
                        If sMwStVerteilung.Contains("Gebührenforderung 16%") AndAlso sMwStVerteilung.Contains("Gebührenguthaben 19%") Then

                            Dim _16 As Decimal = 0
                            Dim _19 As Decimal = 0
                            Dim _Corona As Decimal = 0

                            For Each sN As String In sMwStVerteilung.Split(CChar(vbCr))
                                If sN.Contains("Gebührenforderung 16%") Then
                                    _16 = Convert.ToDecimal(sN.Substring(0, sN.IndexOf(" ")))
                                ElseIf sN.Contains("Gebührenguthaben 19%") Then
                                    _19 = Convert.ToDecimal(sN.Substring(0, sN.IndexOf(" ")))
                                End If
                            Next

                            ' The correction is the 19% tax on the credit minus the tax at 16%.
                            ' For example, with _19 = 119.00 and a net base of 100.00, the first
                            ' branch gives 19.00 - 16.00 = 3.00.
                            If _19 > _16 Then
                                _Corona = CDec(Math.Round(CDbl(_19) - RAMain.RARundeKaufm(CDbl(_19) / 1.19), 2) - Math.Round(RAMain.RARundeKaufm(CDbl(_19) / 1.19) * 1.16 - RAMain.RARundeKaufm(CDbl(_19) / 1.19), 2))
                            Else
                                _Corona = CDec(Math.Round(CDbl(_19) - RAMain.RARundeKaufm(CDbl(_19) / 1.19), 2) - Math.Round(CDbl(_19) - RAMain.RARundeKaufm(CDbl(_19) / 1.16), 2))
                            End If

                            ' Inserted before the separator. fMwSt carries the correction amount
                            ' and KorrekturInfo1916BetragOrg the 19% credit it was computed from.
                            Me.Insert(i, New clsAktoListItem(Me) With {.dtDatum = Date.Today, .sText = $"{SteuerKurzBez}. Gebührenguthaben Corona-Steuerhilfe (Gebühren: {_19.ToString("N2")} / Bemessungsgrundlage: -{RAMain.RARundeKaufm(CDbl(_19) / 1.19).ToString("N2")}): -{_Corona.ToString("N2")} €", .KorrekturInfo1916BetragOrg = _19, .fMwSt = CSng(_Corona), .eType = clsAktoListItem.eAktoItemType.KorrekturInfo1916})

                        End If
                    End If
                    '***********************************************************************************************************

                End If

            End If

            ' Adds one text line per VAT rate with the fee turnover, joined by line breaks, when
            ' the total turnover is not zero.
            If getGebuehrenUmsatz() <> 0 And _bKeinAktenkontoJournal Then

                Dim sGebUmsatz As String = String.Empty

                For Each v In GetGebuehrenUmsatzGroupedByMwst()
                    sGebUmsatz &= If(String.IsNullOrEmpty(sGebUmsatz), "", vbCrLf) & v.dValue.ToString("N") & RAMain.RABenutzer.sEuroZeichen & " Gebührenumsatz " & v.sKey & "% " & SteuerKurzBez
                Next

                Me.Add(New clsAktoListItem(Me) With {.sText = sGebUmsatz, .eType = clsAktoListItem.eAktoItemType.Text})

            End If

            'auch AGF Saldo aktualisieren
            If (View And eView.aktSalden) = eView.aktSalden Then
                ' Running-total view: every booking row before the first separator is copied into
                ' a helper list, and its three amounts are replaced with the balance of the helper
                ' list so far. Columns that were not zero are marked in ChangedValueFlag first.
                ' The helper's constructor picks its own backend.
                Dim lstAbgl As New clsAktoList
                For Each BUCHUNG In Me.Items
                    If BUCHUNG.eType = clsAktoListItem.eAktoItemType.SaldoTrenner Then Exit For
                    If BUCHUNG.eType <> clsAktoListItem.eAktoItemType.Saldo Then
                        If BUCHUNG.dAuslagen <> 0 Then
                            BUCHUNG.ChangedValueFlag = BUCHUNG.ChangedValueFlag Or clsAktoListItem.eAktoItemType.Auslage
                        End If
                        If BUCHUNG.dGebuehren <> 0 Then
                            BUCHUNG.ChangedValueFlag = BUCHUNG.ChangedValueFlag Or clsAktoListItem.eAktoItemType.Gebuehr
                        End If
                        If BUCHUNG.dFremdgeld <> 0 Then
                            BUCHUNG.ChangedValueFlag = BUCHUNG.ChangedValueFlag Or clsAktoListItem.eAktoItemType.Fremdgeld
                        End If
                        lstAbgl.Add(New clsAktoListItem(Me) With {.dAuslagen = BUCHUNG.dAuslagen, .dGebuehren = BUCHUNG.dGebuehren, .dFremdgeld = BUCHUNG.dFremdgeld, .dtDatum = BUCHUNG.dtDatum})
                        ' GetSaldo does not filter by date beyond the DM/Euro split, so the helper
                        ' list holding only the rows so far is what makes the result a running
                        ' total.
                        Dim _Salden As clsSalden = lstAbgl.GetSalden(BUCHUNG.dtDatum, True)
                        BUCHUNG.dAuslagen = _Salden.dAuslagen
                        BUCHUNG.dGebuehren = _Salden.dGebuehren
                        BUCHUNG.dFremdgeld = _Salden.dFremdgeld
                    End If
                Next


            End If

        End Sub
        ''' <summary>
        ''' Salden is overwritten with GetSalden for dtDatum and returned to the caller through
        ''' ByRef. With empty text the row reads "SALDO" plus "Forderung an Mandant" when dBetrag is
        ''' negative or "Guthaben Mandant" when positive; at zero no suffix is added.
        ''' </summary>
        Friend Function CreateSaldenItem(dtDatum As Date, sText As String, ByRef Salden As clsSalden) As clsAktoListItem
            Dim saldo As New clsAktoListItem(Me)
            Salden = GetSalden(dtDatum)
            With saldo
                .dtDatum = dtDatum

                .dAuslagen = Salden.dAuslagen
                .dGebuehren = Salden.dGebuehren
                .dFremdgeld = Salden.dFremdgeld

                ' Parses as (sText = STR_SALDO_VJ) = False, so previous-year rows keep an empty
                ' dBetrag.
                If sText = STR_SALDO_VJ = False Then .dBetrag = Salden.dGesamt

                If sText.Length > 0 Then
                    .sText = sText
                Else
                    .sText = STR_SALDO
                    Select Case .dBetrag
                        Case Is < 0
                            .sText &= " Forderung an Mandant"
                        Case Is > 0
                            .sText &= " Guthaben Mandant"
                    End Select
                End If
                .eFontStyle = FontStyle.Bold
                If sText = STR_SALDO_VJ Then .cBackColor = Drawing.Color.LightGray
                .eType = clsAktoListItem.eAktoItemType.Saldo
            End With

            ' Raised for every balance row built, so a file with DM rows raises it three times,
            ' and the last event carries the closing balance.
            RaiseEvent SaldenBerechnet(Salden)

            Return saldo
        End Function

        ''' <summary>
        ''' Builds the VAT-distribution text. Rows and their split parts (arrExtItems) are gathered,
        ''' only leaf rows that are not Saldo or Text are kept, and fees are summed per VAT rate
        ''' with DM rows converted to euro.
        ''' </summary>
        Private Function CreateMwStVerteilungText() As String

            Dim arrBuchungen(-1) As clsAktoListItem
            Array.Resize(arrBuchungen, Me.Count)
            Me.CopyTo(arrBuchungen, 0)

            ' Rows with an empty Guid each add their own split parts. Rows sharing a Guid add the
            ' first row's split parts once, so shared parts are not counted twice.
            Dim lstGuid As List(Of IGrouping(Of String, clsAktoListItem)) = Me.Items.GroupBy(Function(R) R.Guid).ToList

            For Each grp As IGrouping(Of String, clsAktoListItem) In lstGuid

                If grp(0).Guid.Length = 0 Then

                    For Each arr In grp.Where(Function(p) p.arrExtItems.Length > 0).Select(Function(p) p.arrExtItems).ToList

                        For i = 0 To arr.Length - 1
                            Array.Resize(arrBuchungen, arrBuchungen.Length + 1)
                            arrBuchungen(arrBuchungen.Length - 1) = arr(i)
                        Next

                    Next


                Else

                    For Each bu As clsAktoListItem In grp(0).arrExtItems
                        Array.Resize(arrBuchungen, arrBuchungen.Length + 1)
                        arrBuchungen(arrBuchungen.Length - 1) = bu
                    Next

                End If

            Next

            'alle nicht Korrekturbuchungen inkl. Aufteilungsbuchungen
            'gleichartigen Mwst-Saetzen zusammenfassen
            arrBuchungen = arrBuchungen.Where(Function(x) x.arrExtItems.Length = 0 AndAlso x.eType <> clsAktoListItem.eAktoItemType.Saldo AndAlso x.eType <> clsAktoListItem.eAktoItemType.Text).ToArray

            ' Counts the rates with a non-zero fee sum, including the rate -1.
            Dim iAnzahlMwSt As Integer = 0

            Dim sGebUmsatz As String = String.Empty
            Dim sMwStOhne As String = String.Empty

            ' Groups the rows by fMwSt in ascending rate order, so lines appear from the lowest
            ' rate up.
            For Each kvp In From g In (From p As clsAktoListItem In arrBuchungen Order By p.fMwSt Group By Key = p.fMwSt Into Group)
                            Select value = g.Key, item = g.Group

                Dim sngMwSt As Single = Single.Parse(CStr(kvp.value))

                'Gebühren berechnen
                Dim dcGebuehrenSumme As Decimal = (From p As clsAktoListItem In arrBuchungen
                                                   Where p.fMwSt = sngMwSt And p.eType <> clsAktoListItem.eAktoItemType.Saldo And p.arrExtItems.Length = 0
                                                   Select p.dGebuehren / If(p.dtDatum < DAT_EUR_AB, EUR_FAKTOR, 1)).Sum

                ' A negative sum is shown as a claim and a positive one as a credit, both as
                ' absolute values. For example, -200 at 19 gives "200,00€ Gebührenforderung 19%
                ' MwSt" in German formatting.
                If dcGebuehrenSumme <> 0 Then

                    Dim sMwSt As String = Math.Abs(dcGebuehrenSumme).ToString("N") & RAMain.RABenutzer.sEuroZeichen & If(dcGebuehrenSumme < 0, " Gebührenforderung ", " Gebührenguthaben ")

                    ' The rate -1 gets its own wording and is appended after all other rates.
                    If sngMwSt = -1 Then
                        sMwStOhne = sMwSt & "ohne erkennbaren " & SteuerKurzBez & "-Satz"
                    Else
                        sGebUmsatz = sGebUmsatz & sMwSt & sngMwSt.ToString & "% " & SteuerKurzBez & ", "
                    End If

                    iAnzahlMwSt += 1

                End If

            Next

            ' With fewer than two rates there is nothing to distribute and the text is empty.
            If iAnzahlMwSt < 2 Then

                sGebUmsatz = String.Empty

            ElseIf sMwStOhne.Length > 0 Then

                sGebUmsatz &= sMwStOhne

            ElseIf sGebUmsatz.EndsWith(", ") Then

                sGebUmsatz = sGebUmsatz.Substring(0, sGebUmsatz.Length - 2)

            End If

            ' The ", " separators become line breaks. AddSaldenRows splits these lines on vbCr to
            ' read the amounts back.
            Return sGebUmsatz.Replace(", ", vbCrLf)

        End Function

        ''' <summary>
        ''' "USt" when runtime setting 186 contains "U", otherwise "MwSt".
        ''' </summary>
        Private ReadOnly Property SteuerKurzBez As String
            Get
                If Not RAMain.RADat(186).Contains("U") Then Return "MwSt" Else Return "USt"
            End Get
        End Property

        ''' <summary>
        ''' Sums fees per VAT rate like the text builder, but with three differences. It takes split
        ''' parts from every row without a Kontenabgleich bit, skips the Guid grouping, and does not
        ''' convert DM rows.
        ''' </summary>
        Public Function GetMwSTVerteilung() As List(Of clsSaldenMwSt)

            Dim lst As New List(Of clsSaldenMwSt)

            Dim arrBuchungen(-1) As clsAktoListItem
            Array.Resize(arrBuchungen, Me.Count)
            Me.CopyTo(arrBuchungen, 0)

            For Each arr In Me.Items.Where(Function(p) p.arrExtItems.Length > 0 AndAlso (p.eType And clsAktoListItem.eAktoItemType.Kontenabgleich) = 0).Select(Function(p) p.arrExtItems).ToList

                For i = 0 To arr.Length - 1
                    Array.Resize(arrBuchungen, arrBuchungen.Length + 1)
                    arrBuchungen(arrBuchungen.Length - 1) = arr(i)
                Next

            Next

            'alle nicht Korrekturbuchungen inkl. Aufteilungsbuchungen
            'gleichartigen Mwst-Saetzen zusammenfassen
            arrBuchungen = arrBuchungen.Where(Function(x) x.arrExtItems.Length = 0 AndAlso x.eType <> clsAktoListItem.eAktoItemType.Saldo AndAlso x.eType <> clsAktoListItem.eAktoItemType.Text).ToArray

            For Each kvp In From g In (From p As clsAktoListItem In arrBuchungen Order By p.fMwSt Group By Key = p.fMwSt Into Group)
                            Select value = g.Key, item = g.Group

                Dim sngMwSt As Single = Single.Parse(CStr(kvp.value))

                ' Takes only leaf rows, so a split booking counts through its parts and not
                ' through the parent row as well.
                Dim dcGebuehrenSumme As Decimal = (From p As clsAktoListItem In arrBuchungen
                                                   Where p.fMwSt = sngMwSt And p.eType <> clsAktoListItem.eAktoItemType.Saldo And p.arrExtItems.Length = 0
                                                   Select p.dGebuehren).Sum

                If dcGebuehrenSumme <> 0 Then

                    lst.Add(New clsSaldenMwSt(sngMwSt.ToString, dcGebuehrenSumme))

                End If

            Next
            Return lst

        End Function

        ''' <summary>
        ''' Fee turnover is the sum of fee plus hidden fee over non-Saldo rows that have a positive
        ''' fee, a listed type or a positive hidden fee, minus the fees of "1S" rows. For example,
        ''' +300 "R*", -50 "xx" and +40 "1S" give 290 - 40 = 250.
        ''' </summary>
        Private Function getGebuehrenUmsatz() As Double

            Dim dcGebuehrenSumme As Decimal = (From p As clsAktoListItem In Me.Items
                                               Where (p.dGebuehren > 0 Or _gebuehrenUmsatzTypes.Contains(p.sBuchArt) Or p.dHiddenGebuehren > 0) And p.eType <> clsAktoListItem.eAktoItemType.Saldo).Sum(Function(p) (p.dHiddenGebuehren + p.dGebuehren) / If(p.dtDatum < DAT_EUR_AB, EUR_FAKTOR, 1))

            ' 1S rows are subtracted without DM conversion.
            Dim dcGebuehrenSumme1S As Decimal = (From p As clsAktoListItem In Me.Items Where p.sBuchArt = "1S").Sum(Function(p) p.dGebuehren)

            Return CDbl(dcGebuehrenSumme - dcGebuehrenSumme1S)

        End Function

        ''' <summary>
        ''' Per-rate version of the fee turnover. It gathers split parts with the Guid grouping,
        ''' also leaves out AbrechnungAktenkonto rows, and subtracts 1S fees of the same rate with
        ''' DM conversion. Rates whose result is zero are skipped.
        ''' </summary>
        Private Function GetGebuehrenUmsatzGroupedByMwst() As List(Of clsSaldenMwSt)

            Dim lst As New List(Of clsSaldenMwSt)

            Dim arrBuchungen(-1) As clsAktoListItem
            Array.Resize(arrBuchungen, Me.Count)
            Me.CopyTo(arrBuchungen, 0)

            Dim lstGuid As List(Of IGrouping(Of String, clsAktoListItem)) = Me.Items.GroupBy(Function(R) R.Guid).ToList

            For Each grp As IGrouping(Of String, clsAktoListItem) In lstGuid

                If grp(0).Guid.Length = 0 Then

                    For Each arr In grp.Where(Function(p) p.arrExtItems.Length > 0).Select(Function(p) p.arrExtItems).ToList

                        For i = 0 To arr.Length - 1
                            Array.Resize(arrBuchungen, arrBuchungen.Length + 1)
                            arrBuchungen(arrBuchungen.Length - 1) = arr(i)
                        Next

                    Next


                Else

                    For Each bu As clsAktoListItem In grp(0).arrExtItems
                        Array.Resize(arrBuchungen, arrBuchungen.Length + 1)
                        arrBuchungen(arrBuchungen.Length - 1) = bu
                    Next

                End If

            Next

            'alle nicht Korrekturbuchungen inkl. Aufteilungsbuchungen
            'gleichartigen Mwst-Saetzen zusammenfassen
            arrBuchungen = arrBuchungen.Where(Function(x) x.arrExtItems.Length = 0 AndAlso x.eType <> clsAktoListItem.eAktoItemType.Saldo AndAlso x.eType <> clsAktoListItem.eAktoItemType.Text AndAlso x.eType <> clsAktoListItem.eAktoItemType.AbrechnungAktenkonto).ToArray

            Dim dcGebuehrenSumme As Decimal = 0

            ' Only rows that count as turnover are grouped, so a rate with only other rows does
            ' not appear.
            For Each kvp In From g In (From p As clsAktoListItem In arrBuchungen Where (p.dGebuehren > 0 Or _gebuehrenUmsatzTypes.Contains(p.sBuchArt) Or p.dHiddenGebuehren > 0) And p.eType <> clsAktoListItem.eAktoItemType.Saldo Order By p.fMwSt Group By Key = p.fMwSt Into Group)
                            Select value = g.Key, item = g.Group

                'Gebühren berechnen
                dcGebuehrenSumme = (From p As clsAktoListItem In kvp.item
                                    Select (p.dHiddenGebuehren + p.dGebuehren) / If(p.dtDatum < DAT_EUR_AB, EUR_FAKTOR, 1)).Sum -
                                   (From p As clsAktoListItem In arrBuchungen
                                    Where p.sBuchArt = "1S" AndAlso kvp.value = p.fMwSt
                                    Select p.dGebuehren / If(p.dtDatum < DAT_EUR_AB, EUR_FAKTOR, 1)).Sum

                If dcGebuehrenSumme = 0 Then Continue For

                lst.Add(New clsSaldenMwSt(kvp.value.ToString, dcGebuehrenSumme))

            Next

            Return lst

        End Function
        ''' <summary>
        ''' Sum of all negative fees on non-Saldo rows plus the 1S fees. For example, -80, -20 and a
        ''' 1S row of +30 give -70.
        ''' </summary>
        Private Function getGebuehrenStorno() As Double
            Dim dcGebuehrenSumme As Decimal = (From p As clsAktoListItem In Me.Items
                                               Where (p.dGebuehren < 0 And p.eType <> clsAktoListItem.eAktoItemType.Saldo)).Sum(Function(p) p.dGebuehren)

            Dim dcGebuehrenSumme1S As Decimal = (From p As clsAktoListItem In Me.Items Where p.sBuchArt = "1S").Sum(Function(p) p.dGebuehren)

            Return CDbl(dcGebuehrenSumme + dcGebuehrenSumme1S)

        End Function
        ''' <summary>
        ''' Computes the fee amount and VAT still to settle after the last row of booking type
        ''' AbrechnungAktoMwSt. Only rows with a higher iIndex count; with no such row the start is
        ''' -1, so all rows count.
        ''' </summary>
        Private Function getGebuehrenAbrech() As BetragMwSt
            Dim dcGebuehrenSumme As Decimal

            Dim iAbrechNo As strucBuchungsArt = clsBuchungsArten.GetInstance()(Buchungsarten.AbrechnungAktoMwSt)
            Dim _abrechItem As clsAktoListItem = Me.Items.LastOrDefault(Function(x) x.sBuchArt = iAbrechNo.sKey)
            Dim iLastAbrechItemIndex As Integer = If(_abrechItem Is Nothing, -1, _abrechItem.iIndex)

            Dim MWst16P, MWst16B As Single
            ' The VAT share of a gross fee is fee × (1 - 100/(100 + rate)). For example, -119 at
            ' 19% gives -19.00. The arithmetic is done in Single.
            MWst16P = (From p As clsAktoListItem In Me.Items _
                      Where p.iIndex > iLastAbrechItemIndex And p.dGebuehren < 0 And p.eType <> clsAktoListItem.eAktoItemType.Saldo _
                      ).Sum(Function(p) CSng(p.dGebuehren) * (1 - (100 / (100 + p.fMwSt))))

            '1S hat nur 16 % Gebührenbestand Faktor aufwenden
            MWst16B = (From p As clsAktoListItem In Me.Items Where p.sBuchArt = "1S").Sum(Function(p) CSng(p.dGebuehren) * (1 - (100 / (1 + p.fMwSt))))

            Dim MwSt As BetragMwSt
            ' The result is made absolute and rounded to two places with banker's rounding.
            MwSt.MwSt = CDec(Math.Abs(Math.Round((MWst16P + MWst16B), 2, MidpointRounding.ToEven)))

            ' The amount is the sum of negative fees after the last settlement row plus all 1S
            ' fees, rounded the same way.
            dcGebuehrenSumme = (From p As clsAktoListItem In Me.Items Where p.iIndex > iLastAbrechItemIndex And p.dGebuehren < 0 And p.eType <> clsAktoListItem.eAktoItemType.Saldo).Sum(Function(p) p.dGebuehren)

            'sBuchArt 1S ist immer +
            Dim dcGebuehrenSumme1S As Decimal = (From p As clsAktoListItem In Me.Items Where p.sBuchArt = "1S").Sum(Function(p) p.dGebuehren)

            MwSt.Betrag = Math.Round(dcGebuehrenSumme + dcGebuehrenSumme1S, 2, MidpointRounding.ToEven)


            Return MwSt

        End Function

        ''' <summary>
        ''' Computes the balances as of dtDatum: expenses, fees and third-party money through
        ''' GetSaldo; advance invoices from open items, or from the Vorschuss column when runtime
        ''' setting 274 contains "P"; plus turnover, reversals and settlement. dGesamt leaves
        ''' advance invoices out.
        ''' </summary>
        Public Function GetSalden(ByVal dtDatum As Date) As clsSalden
            Dim Salden As New clsSalden
            With Salden
                .dAuslagen = Me.GetSaldo("Auslagen", dtDatum)
                .dGebuehren = Me.GetSaldo("Gebühren", dtDatum)
                .dFremdgeld = Me.GetSaldo("Fremdgeld", dtDatum)

                If Not RAMain.RADat(274).Contains("P") Then

                    .dVorschussrng = CDec(getVRgFromOP())

                Else

                    .dVorschussrng = Me.GetSaldo("Vorschüsse", dtDatum)

                End If

                .dGebUmsatz = CDec(getGebuehrenUmsatz())
                .dGebStorno = CDec(getGebuehrenStorno())
                .GebAbrech = getGebuehrenAbrech()

                .dGesamt = .dAuslagen + .dGebuehren + .dFremdgeld
            End With

            'für Paratest
            AktoValues.SingletonInstance().SaldoAuslagen = Salden.dAuslagen
            ' The shared AktoValues instance is overwritten on every call, so it holds the values
            ' of the last list computed.
            AktoValues.SingletonInstance().SaldoGebuehren = Salden.dGebuehren
            AktoValues.SingletonInstance().SaldoFremdgeld = Salden.dFremdgeld

            Return Salden
        End Function

        ''' <summary>
        ''' With NurAGF only the three GetSaldo values are set. The remaining fields, dGesamt among
        ''' them, keep their clsSalden defaults, which skips the open-item read in the running-total
        ''' loop.
        ''' </summary>
        Private Function GetSalden(ByVal dtDatum As Date, NurAGF As Boolean) As clsSalden
            Dim Salden As New clsSalden
            With Salden
                .dAuslagen = Me.GetSaldo("Auslagen", dtDatum)
                .dGebuehren = Me.GetSaldo("Gebühren", dtDatum)
                .dFremdgeld = Me.GetSaldo("Fremdgeld", dtDatum)

                If Not NurAGF Then

                    If Not RAMain.RADat(274).Contains("P") Then

                        .dVorschussrng = CDec(getVRgFromOP())

                    Else

                        .dVorschussrng = Me.GetSaldo("Vorschüsse", dtDatum)

                    End If

                    .dGebUmsatz = CDec(getGebuehrenUmsatz())
                    .dGebStorno = CDec(getGebuehrenStorno())
                    .GebAbrech = getGebuehrenAbrech()

                    .dGesamt = .dAuslagen + .dGebuehren + .dFremdgeld

                End If

            End With

            'für Paratest
            AktoValues.SingletonInstance().SaldoAuslagen = Salden.dAuslagen
            AktoValues.SingletonInstance().SaldoGebuehren = Salden.dGebuehren
            AktoValues.SingletonInstance().SaldoFremdgeld = Salden.dFremdgeld

            Return Salden
        End Function

        ''' <summary>
        ''' Returns the open advance invoices of the file in the first row, negated so that an open
        ''' amount of 500 gives -500. Returns 0 for an empty list or when the read fails before the
        ''' sum.
        ''' </summary>
        Private Function getVRgFromOP() As Double
            Dim dcVRg As Double = 0
            If Me.Items.Count > 0 Then

                Dim sAkte As String = Me.Items(0).sAkte

                Try

                    ' Batch mode: one read of all open items over the year range of a Saldenliste
                    ' filter, then filtered by file number on every call.
                    If _bGesamtsaldenAktualisierung Then

                        If _COPFunc Is Nothing Then
                            _COPFunc = New galvolin.fib.OPliste.OPFunktionen(m_bSqlAbgeschalten)
                            With New Fibu.clsFilter(Fibu.clsFilter.eInitType.Saldenliste).dtDatum
                                _COPFunc.OPFilter.iJahrgang.von = .von.Year
                                _COPFunc.OPFilter.iJahrgang.bis = .bis.Year
                            End With
                            _COPFunc.Read_Rechnungen(OPliste.OPFunktionen.eAnzeigeart.OffenePosten)
                        End If

                        dcVRg = CDbl(-(From p As galvolin.fib.OPliste.COPSatz In _COPFunc.listRechnungen
                                       Where (p.Akte.Equals(sAkte) And p.Typ = OPliste.OPTyp.optVorschuss)
                                       Select p.BetragOffen).Sum)

                    ElseIf Not String.IsNullOrEmpty(sAkte) Then

                        ' Single mode: a fresh reader limited to this file number is created on
                        ' each call.
                        With New galvolin.fib.OPliste.OPFunktionen(m_bSqlAbgeschalten)
                            .OPFilter.sAktenNr.von = sAkte
                            .Read_Rechnungen(OPliste.OPFunktionen.eAnzeigeart.OffenePosten)
                            dcVRg = CDbl(-(From p As galvolin.fib.OPliste.COPSatz In .listRechnungen
                                           Where (p.Typ = OPliste.OPTyp.optVorschuss And p.Akte.Equals(sAkte))
                                           Select p.BetragOffen).Sum)
                        End With

                    End If

                Catch ex As Exception
                    ' Read errors are shown only when runtime setting 253 contains "7"; otherwise
                    ' the method returns the value it had before the error.
                    If RAMain.RADat(253).Contains("7") Then MessageBox.Show(ex.Message, "Salden Vorschussrechnung", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

            Return dcVRg

        End Function

        ''' <summary>
        ''' Sums expenses per VAT rate over all rows, Saldo rows included; the rate is passed as its
        ''' string form.
        ''' </summary>
        Public Function GetAuslagenGroupedByMwst(eType As clsAktoListItem.eAktoItemType) As List(Of clsSaldenMwSt)
            Dim lstSaldo As New List(Of clsSaldenMwSt)

            For Each kvp In From g In (From p As clsAktoListItem In Me.Items Where p.dAuslagen <> 0 Order By p.fMwSt Group By Key = p.fMwSt Into Group)
                            Select value = g.Key, item = g.Group
                lstSaldo.Add(New clsSaldenMwSt(kvp.value.ToString, (From p As clsAktoListItem In kvp.item Select p.dAuslagen).Sum))
            Next

            Return lstSaldo

        End Function

        ''' <summary>
        ''' Sums fees per VAT rate, leaving Saldo rows out.
        ''' </summary>
        Public Function GetGebuehrenGroupedByMwst(eType As clsAktoListItem.eAktoItemType) As List(Of clsSaldenMwSt)
            Dim lstSaldo As New List(Of clsSaldenMwSt)

            For Each kvp In From g In (From p As clsAktoListItem In Me.Items Where p.dGebuehren <> 0 AndAlso p.eType <> clsAktoListItem.eAktoItemType.Saldo Order By p.fMwSt Group By Key = p.fMwSt Into Group)
                            Select value = g.Key, item = g.Group
                lstSaldo.Add(New clsSaldenMwSt(kvp.value.ToString, (From p As clsAktoListItem In kvp.item Select p.dGebuehren).Sum))
            Next

            Return lstSaldo

        End Function

        ''' <summary>
        ''' Sums third-party money per VAT rate over all rows, Saldo rows included.
        ''' </summary>
        Public Function GetFremdgeldGroupedByMwst(eType As clsAktoListItem.eAktoItemType) As List(Of clsSaldenMwSt)
            Dim lstSaldo As New List(Of clsSaldenMwSt)

            For Each kvp In From g In (From p As clsAktoListItem In Me.Items Where p.dFremdgeld <> 0 Order By p.fMwSt Group By Key = p.fMwSt Into Group)
                            Select value = g.Key, item = g.Group
                lstSaldo.Add(New clsSaldenMwSt(kvp.value.ToString, (From p As clsAktoListItem In kvp.item Select p.dFremdgeld).Sum))
            Next

            Return lstSaldo

        End Function

        ''' <summary>
        ''' Computes one column's balance over the list rows plus any pending reconciliation
        ''' bookings. Each column accepts a short name, an abbreviation or the full name. An unknown
        ''' name ends the Select without a Return, so the property gives 0.
        ''' </summary>
        Private ReadOnly Property GetSaldo(ByVal sColName As String, Optional ByVal dtDatum As Date = Nothing) As Decimal
            Get

                Dim arrT(Me.Items.Count - 1) As clsAktoListItem
                Me.Items.CopyTo(arrT, 0)

                For Each arr In (From p As clsAktoListItem In Me.Items Where p.arrKtoAbgl.Length > 0 Select p.arrKtoAbgl)
                    Array.Resize(arrT, arrT.Length + arr.Length)
                    arr.CopyTo(arrT, arrT.Length - arr.Length)
                Next

                ' Three cases per column. A date inside the DM period gives the DM sum
                ' unconverted. Exactly DAT_EUR_AB gives that sum converted to euro. Any other
                ' date, including the default, gives the converted DM sum plus all euro rows.
                Select Case sColName

                    Case "A", "Ausl.", "Auslagen"
                        ' The check against Date.MinValue sends a call without a date to the full
                        ' balance branch.
                        If dtDatum <= DAT_DM_BIS And dtDatum > Date.MinValue Then
                            Return (From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dAuslagen)).Sum
                        ElseIf dtDatum = DAT_EUR_AB Then
                            Return RAMain.RARundeKaufm(CDbl((From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dAuslagen)).Sum / EUR_FAKTOR))
                        Else
                            ' For example, DM rows of 195.58 become 99.9985 before RARundeKaufm,
                            ' and euro rows such as 50.00 are then added unconverted.
                            Return RAMain.RARundeKaufm(CDbl((From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dAuslagen)).Sum / EUR_FAKTOR)) + CDbl((From p As clsAktoListItem In arrT Where p.dtDatum > DAT_DM_BIS And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select p.dAuslagen).Sum)
                        End If

                    Case "G", "Geb.", "Gebühren"
                        If dtDatum <= DAT_DM_BIS And dtDatum > Date.MinValue Then
                            Return (From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dGebuehren)).Sum
                        ElseIf dtDatum = DAT_EUR_AB Then
                            Return RAMain.RARundeKaufm(CDbl((From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dGebuehren)).Sum / EUR_FAKTOR))
                        Else
                            Return RAMain.RARundeKaufm(CDbl((From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dGebuehren)).Sum / EUR_FAKTOR)) + CDbl((From p As clsAktoListItem In arrT Where p.dtDatum > DAT_DM_BIS And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select p.dGebuehren).Sum)
                        End If

                    Case "F", "Fremdg.", "Fremdgeld"
                        If dtDatum <= DAT_DM_BIS And dtDatum > Date.MinValue Then
                            Return (From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dFremdgeld)).Sum
                        ElseIf dtDatum = DAT_EUR_AB Then
                            Return RAMain.RARundeKaufm(CDbl((From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dFremdgeld)).Sum / EUR_FAKTOR))
                        Else
                            Return RAMain.RARundeKaufm(CDbl((From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dFremdgeld)).Sum / EUR_FAKTOR)) + CDbl((From p As clsAktoListItem In arrT Where p.dtDatum > DAT_DM_BIS And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select p.dFremdgeld).Sum)
                        End If

                    Case "V", "Vorsch.", "Vorschüsse"
                        If dtDatum <= DAT_DM_BIS And dtDatum > Date.MinValue Then
                            Return (From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dVorschuss)).Sum
                        ElseIf dtDatum = DAT_EUR_AB Then
                            Return RAMain.RARundeKaufm(CDbl((From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dVorschuss)).Sum / EUR_FAKTOR))
                        Else
                            Return RAMain.RARundeKaufm(CDbl((From p As clsAktoListItem In arrT Where p.dtDatum < DAT_EUR_AB And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select RundeKaufm(p.dVorschuss)).Sum / EUR_FAKTOR)) + CDbl((From p As clsAktoListItem In arrT Where p.dtDatum > DAT_DM_BIS And p.eType <> clsAktoListItem.eAktoItemType.Saldo Select p.dVorschuss).Sum)
                        End If

                End Select

            End Get
        End Property

#End Region

    End Class

End Namespace
