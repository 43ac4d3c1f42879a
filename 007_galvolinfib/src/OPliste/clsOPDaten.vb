' Holds the data and settings for the open-item list: a part-record class that saves itself
' through a storage object chosen when it is built, a shared set of print settings, invoice-number
' settings and a DataTable of per-address reminder periods. All settings are read from and written
' to INI profiles through RARuntime, keyed by the user number, the pool path or fixed sections.
' The reminder-period table is built once from two older files, written as XML and read from that
' XML afterwards. A serializable protocol record copies one part record of a booking when it is
' constructed. Print settings are loaded by GetInstance, but the reminder print settings need a
' separate Get_MahnDruckeinstellung call.
Imports System.IO
Imports System.Data.SqlClient
Imports galvolin.fib.OPliste
Imports System.Xml.Serialization
Imports galvolin.common.contracts
Imports talrevik.business.Math.Financial
Imports galvolin.common
Imports galvolin.business.objects
Imports galvolin.common.Utilities
Imports galvolin.common.ramain
Imports galvolin.common.Utilities.StringExtensions


Namespace OPliste

    ''' <summary>
    ''' One part record of an open item, with open amounts, reminder level and reminder dates;
    ''' saving hands the instance to the storage object created in its constructor, so the storage
    ''' kind is the one active when the instance was made.
    ''' </summary>
    Public Class OPBuchTeilSatz
        ''' <summary>
        ''' Left out of XML serialization so only the data properties are written; it is filled in
        ''' the constructor.
        ''' </summary>
        <XmlIgnore> Public clsOPData As OPData
        Public Property RgNr As String

        ''' <summary>
        ''' Starts as an empty string, and the setter calls Trim before storing, so Akte never
        ''' returns Nothing; assigning Nothing throws instead.
        ''' </summary>
        Private Property _Akte As String = ""
        Public Property Akte As String
            Get
                Return _Akte
            End Get
            Set(ByVal value As String)
                _Akte = value.Trim
            End Set
        End Property

        ''' <summary>
        ''' Defaults to "0" rather than empty, so a part record with no address set reads as address
        ''' "0".
        ''' </summary>
        Private Property _Adresse As String = "0"
        Public Property Adresse As String
            Get
                Return _Adresse
            End Get
            Set(ByVal value As String)
                _Adresse = value.Trim
            End Set
        End Property

        Public Property Abzugsbetrag As Decimal
        Public Property AbzugAuslagen As Decimal

        Private Property _AuslagenOffen As Decimal = 0
        Public Property AuslagenOffen As Decimal
            Get
                Return _AuslagenOffen
            End Get
            Set(ByVal value As Decimal)
                _AuslagenOffen = value
            End Set
        End Property

        Private Property _BetragOffen As Decimal = 0
        Public Property BetragOffen As Decimal
            Get
                Return _BetragOffen
            End Get
            Set(ByVal value As Decimal)
                _BetragOffen = value
            End Set
        End Property

        ''' <summary>
        ''' Reminder level kept as text starting at "0"; OPProtocol copies it unchanged.
        ''' </summary>
        Public Property Mahnstufe As String = "0"

        Private Property _Mahnung1 As Date
        Public Property Mahnung1 As Date
            Get
                Return _Mahnung1
            End Get
            Set(ByVal value As Date)
                _Mahnung1 = value
            End Set
        End Property
        Private Property _Mahnung2 As Date
        Public Property Mahnung2 As Date
            Get
                Return _Mahnung2
            End Get
            Set(ByVal value As Date)
                _Mahnung2 = value
            End Set
        End Property
        Private Property _LetzteMahnung As Date
        Public Property LetzteMahnung As Date
            Get
                Return _LetzteMahnung
            End Get
            Set(ByVal value As Date)
                _LetzteMahnung = value
            End Set
        End Property

        ''' <summary>
        ''' New part records start in the open state.
        ''' </summary>
        Private Property _Status As OPStatus = OPStatus.offen
        Public Property Status() As OPStatus
            Get
                Return _Status
            End Get
            Set(ByVal value As OPStatus)
                _Status = value
            End Set
        End Property

        Private Property _OPsatzID As Int32 = 0
        Public Property OPsatzID() As Int32
            Get
                Return _OPsatzID
            End Get
            Set(ByVal value As Int32)
                _OPsatzID = value
            End Set
        End Property

        Public Property Empfart As Byte = 1


        Public Property TeilsatzID As Integer = 0
        ''' <summary>
        ''' Passes -1 as the record id to Save_Teilrechnung and returns its result for the same
        ''' invoice number.
        ''' </summary>
        Public Function Save_NewTeilrechnung(ByVal Rgnr As String) As Boolean
            Return Save_Teilrechnung(Rgnr, -1)
        End Function

        ''' <summary>
        ''' Hands the invoice number and this whole part record to Update_TeilOP on the storage
        ''' object and returns its success flag.
        ''' </summary>
        Public Function Save_Teilrechnung(ByVal Rgnr As String, Optional Satz_ID As Integer = 0) As Boolean
            Return clsOPData.Update_TeilOP(Rgnr, Me)
        End Function

        ''' <summary>
        ''' When the runtime reports conversion state OPinSQL the part record uses an OPSQLData
        ''' object, otherwise an OPFileData object; both are assigned to the same field, so the save
        ''' methods work the same way for either.
        ''' </summary>
        Public Sub New()
            If RARuntime.Instance.RAbWelcherKonvertierungsStand(common.contracts.Konvertierungsstand.OPinSQL) Then
                clsOPData = New OPSQLData
            Else
                clsOPData = New OPFileData
            End If

        End Sub


    End Class

    ''' <summary>
    ''' Print settings for the list and for reminder letters, shared through one lazily created
    ''' instance; some values are stored per user number, others per pool path and a few in fixed
    ''' sections of other INI files.
    ''' </summary>
    Public Class Druckeinstellung
        Public Fontname As String
        Public FontHeight As Short
        Public Drucker As String
        Public Schacht As String
        Public ShowEinstellung As Boolean
        Public Seitenzahl As Boolean
        Public Gitternetz As Boolean
        Public Quer As Boolean
        Public Excelpath As String = ""
        Public FaxDrucker As String
        Public FaxSchacht As String
        Public MahnDrucker1 As String
        Public Mahnschacht1 As String
        Public Mahnschacht2 As String
        Public Duplex As Boolean
        Public NotAlternate As Boolean
        Public IsGridcolor_BetragInRed As Boolean

        Public UTDrucker As String
        Public UTSchacht As String
        Public UTVorMahnbrief As Boolean

        Public BKListDatei As Integer
        Public BKListDruck As Integer
        Public BKListFax As Integer
        Public Referatsbezogen As Boolean
        Public NumberOfPrints As Integer
        Public WithListOfReminder As Boolean
        Public Print_MoneyTransferForm As Boolean

#Region "Singleton Code"
        ''' <summary>
        ''' Created and filled on the first GetInstance call; after DisposeInstance clears it, the
        ''' next call builds a new one and rereads the profiles.
        ''' </summary>
        Private Shared instance As Druckeinstellung = Nothing
        Private Shared ReadOnly mylock As Object = New Object
        Public Shared Function GetInstance() As Druckeinstellung
            ' The lock makes sure creation and the first load happen once even when several
            ' threads call at the same time; later calls only return the cached object.
            SyncLock mylock
                If instance Is Nothing Then
                    instance = New Druckeinstellung
                    ' Only the general list settings are loaded here; the reminder fields keep
                    ' their defaults until Get_MahnDruckeinstellung is called.
                    instance.Get_Druckeinstellung()
                End If
            End SyncLock
            Return instance
        End Function
        ''' <summary>
        ''' Drops the cached instance without saving, so field changes not yet written with a save
        ''' method are lost.
        ''' </summary>
        Public Shared Sub DisposeInstance()
            instance = Nothing
        End Sub
#End Region
        ''' <summary>
        ''' Returns RARuntime.Instance on each access, so every profile call uses the user number
        ''' and pool path current at that moment.
        ''' </summary>
        Private ReadOnly Property cRAMain() As RARuntime
            Get
                Return RARuntime.Instance
            End Get

        End Property
        ''' <summary>
        ''' Reads font, font size, printer, tray, orientation, duplex, alternation and Excel path
        ''' with the user number as section, page numbers and the always-show flag with the pool
        ''' path as section, and the grid colour from section Display of OP_Net.INI.
        ''' </summary>
        Sub Get_Druckeinstellung()
            Fontname = cRAMain.RAGetProfile(cRAMain.RABenutzer.lNummer.ToString, "Schrift", "Arial", "OP.INI")
            FontHeight = cRAMain.RAGetProfileShort(cRAMain.RABenutzer.lNummer.ToString, "Schriftgröße", 8, "OP.INI")
            Drucker = cRAMain.RAGetProfile(cRAMain.RABenutzer.lNummer.ToString, "Drucker", "", "OP.INI")
            Schacht = cRAMain.RAGetProfile(cRAMain.RABenutzer.lNummer.ToString, "Schacht", "", "OP.INI")

            'Seitennummer immer Poolabhähngig und nicht Benutzerabhängig speichern
            Seitenzahl = cRAMain.RAGetProfileBoolean(cRAMain.RAPlatz.sPoolPath, "Seitennummern", False, "OP.INI")
            ' Gitternetz and ShowEinstellung are read as integers and turned into Boolean on
            ' assignment, so 0 gives False and any other number True.
            Gitternetz = cRAMain.RAGetProfileInteger(cRAMain.RABenutzer.lNummer.ToString, "Gitternetz", 0, "OP.INI")
            ShowEinstellung = cRAMain.RAGetProfileInteger(cRAMain.RAPlatz.sPoolPath, "Immer", 0, "OP.INI")
            Quer = cRAMain.RAGetProfileBoolean(cRAMain.RABenutzer.lNummer.ToString, "Quer", False, "OP.INI")
            Duplex = cRAMain.RAGetProfileBoolean(cRAMain.RABenutzer.lNummer.ToString, "Duplex", False, "OP.INI")
            NotAlternate = cRAMain.RAGetProfileBoolean(cRAMain.RABenutzer.lNummer.ToString, "Nicht alternierend", False, "OP.INI")
            Excelpath = cRAMain.RAGetProfile(cRAMain.RABenutzer.lNummer.ToString, "Excel", "", "OP.INI")
            IsGridcolor_BetragInRed = cRAMain.RAGetProfileBoolean("Display", "IsGridcolor_BetragInRed", True, "OP_Net.INI") ' rot = True, Grau = false
        End Sub
        ''' <summary>
        ''' Writes the list settings back under the same keys Get_Druckeinstellung reads; the two
        ''' Booleans read as integers are written as 1 or 0 so the next read gives the same value.
        ''' </summary>
        Sub Save_Druckeinstellung()
            cRAMain.RAPutProfile(cRAMain.RABenutzer.lNummer.ToString, "Schrift", Fontname, "OP.INI")
            cRAMain.RAPutProfile(cRAMain.RABenutzer.lNummer.ToString, "Schriftgröße", FontHeight, "OP.INI")
            cRAMain.RAPutProfileInteger(cRAMain.RABenutzer.lNummer.ToString, "Gitternetz", If(Gitternetz, 1, 0), "OP.INI")
            cRAMain.RAPutProfileInteger(cRAMain.RAPlatz.sPoolPath, "Immer", IIf(ShowEinstellung, 1, 0), "OP.INI")
            cRAMain.RAPutProfileBoolean(cRAMain.RABenutzer.lNummer.ToString, "Quer", Quer, "OP.INI")
            cRAMain.RAPutProfileBoolean(cRAMain.RAPlatz.sPoolPath, "Nicht alternierend", NotAlternate, "OP.INI")
            cRAMain.RAPutProfile(cRAMain.RABenutzer.lNummer.ToString, "Drucker", Drucker, "OP.INI")
            cRAMain.RAPutProfile(cRAMain.RABenutzer.lNummer.ToString, "Schacht", Schacht, "OP.INI")
            cRAMain.RAPutProfileBoolean(cRAMain.RABenutzer.lNummer.ToString, "Duplex", Duplex, "OP.INI")
            cRAMain.RAPutProfile(cRAMain.RABenutzer.lNummer.ToString, "Excel", Excelpath, "OP.INI")
            cRAMain.RAPutProfileBoolean("Display", "IsGridcolor_BetragInRed", IsGridcolor_BetragInRed, "OP_Net.INI")
        End Sub

        ''' <summary>
        ''' Reads the reminder-letter, fax and transfer-form settings; most live under the pool path
        ''' in OP.INI, the transfer-form printer and tray in section Druck of
        ''' CCommon.RAGeldINI_POOL, and the three BKList values in section Mahndruck of
        ''' CCommon.OPINI_POOL with default 1.
        ''' </summary>
        Sub Get_MahnDruckeinstellung()
            MahnDrucker1 = cRAMain.RAGetProfile(cRAMain.RAPlatz.sPoolPath, "MahnDrucker1", "", "OP.INI")
            Mahnschacht1 = cRAMain.RAGetProfile(cRAMain.RAPlatz.sPoolPath, "MahnSchacht1", "", "OP.INI")
            Mahnschacht2 = cRAMain.RAGetProfile(cRAMain.RAPlatz.sPoolPath, "MahnSchacht2", "", "OP.INI")

            'ÜT
            FaxDrucker = cRAMain.RAGetProfile(cRAMain.RAPlatz.sPoolPath, "FaxDrucker", "", "OP.INI")
            FaxSchacht = cRAMain.RAGetProfile(cRAMain.RAPlatz.sPoolPath, "FaxSchacht", "", "OP.INI")
            UTDrucker = cRAMain.RAGetProfile("Druck", "UTDrucker", "", CCommon.RAGeldINI_POOL)
            UTSchacht = cRAMain.RAGetProfile("Druck", "UTSchacht", "", CCommon.RAGeldINI_POOL)
            UTVorMahnbrief = cRAMain.RAGetProfileBoolean(cRAMain.RAPlatz.sPoolPath, "UT_VorMahnbrief", False, "OP.INI")
            BKListDatei = cRAMain.RAGetProfileInteger("Mahndruck", "BKListDatei", 1, CCommon.OPINI_POOL)
            BKListDruck = cRAMain.RAGetProfileInteger("Mahndruck", "BKListDruck", 1, CCommon.OPINI_POOL)
            BKListFax = cRAMain.RAGetProfileInteger("Mahndruck", "BKListFax", 1, CCommon.OPINI_POOL)
            Referatsbezogen = cRAMain.RAGetProfileBoolean(cRAMain.RAPlatz.sPoolPath, "Mahntext referatsbezogen", False, "OP.INI")
            ' A missing key gives one print per reminder letter.
            NumberOfPrints = cRAMain.RAGetProfileInteger(cRAMain.RAPlatz.sPoolPath, "Druckanzahl Mahnbrief", 1, "OP.INI")
            WithListOfReminder = cRAMain.RAGetProfileBoolean(cRAMain.RAPlatz.sPoolPath, "Druck mit Mahnliste", False, "OP.INI")
            Print_MoneyTransferForm = cRAMain.RAGetProfileBoolean(cRAMain.RAPlatz.sPoolPath, "Mahnbrief mit ÜTräger", False, "OP.INI")

        End Sub
        ''' <summary>
        ''' Writes the reminder settings; the BKList integers are written as their ToString text
        ''' through RAPutProfile, which the integer read in Get_MahnDruckeinstellung turns back into
        ''' a number.
        ''' </summary>
        Sub Save_MahnDruckeinstellung()
            cRAMain.RAPutProfile(cRAMain.RAPlatz.sPoolPath, "MahnDrucker1", MahnDrucker1, "OP.INI")
            cRAMain.RAPutProfile(cRAMain.RAPlatz.sPoolPath, "MahnSchacht1", Mahnschacht1, "OP.INI")
            cRAMain.RAPutProfile(cRAMain.RAPlatz.sPoolPath, "MahnSchacht2", Mahnschacht2, "OP.INI")
            cRAMain.RAPutProfile("Mahndruck", "BKListDatei", BKListDatei.ToString, CCommon.OPINI_POOL)
            cRAMain.RAPutProfile("Mahndruck", "BKListDruck", BKListDruck.ToString, CCommon.OPINI_POOL)
            cRAMain.RAPutProfile("Mahndruck", "BKListFax", BKListFax.ToString, CCommon.OPINI_POOL)

            cRAMain.RAPutProfile(cRAMain.RAPlatz.sPoolPath, "FaxDrucker", FaxDrucker, "OP.INI")
            cRAMain.RAPutProfile(cRAMain.RAPlatz.sPoolPath, "FaxSchacht", FaxSchacht, "OP.INI")
            cRAMain.RAPutProfile(cRAMain.RAPlatz.sPoolPath, "UTSchacht", UTSchacht, "OP.INI")
            cRAMain.RAPutProfileBoolean(cRAMain.RAPlatz.sPoolPath, "UT_VorMahnbrief", UTVorMahnbrief, "OP.INI")
            cRAMain.RAPutProfileBoolean(cRAMain.RAPlatz.sPoolPath, "Mahntext referatsbezogen", Referatsbezogen, "OP.INI")
            cRAMain.RAPutProfileInteger(cRAMain.RAPlatz.sPoolPath, "Druckanzahl Mahnbrief", NumberOfPrints, "OP.INI")
            cRAMain.RAPutProfileBoolean(cRAMain.RAPlatz.sPoolPath, "Druck mit Mahnliste", WithListOfReminder, "OP.INI")
            cRAMain.RAPutProfileBoolean(cRAMain.RAPlatz.sPoolPath, "Mahnbrief mit ÜTräger", Print_MoneyTransferForm, "OP.INI")
        End Sub

    End Class

    ''' <summary>
    ''' Invoice-number settings: the start number per pool, the first invoice number of the current
    ''' year split into year part and running number, and the highest existing invoice number.
    ''' </summary>
    Public Class EinstellungSonst
        Public VonRgNr As String = ""
        Public lfdNr_FirstRgNr As String = ""
        Public Jahr_FirstRgNr As String = ""
        Public FirstRgNr As String = ""
        Public lastRgNr As String = ""
        ''' <summary>
        ''' FirstRgNr goes into the global OP INI under a key built from the last two characters of
        ''' Jahr_FirstRgNr, so a year part ending in 31 gives the key "erste RgNr/31"; exceptions
        ''' are caught and ignored, so the caller gets no failure signal.
        ''' </summary>
        Public Sub Save()
            Try
                RARuntime.Instance.RAPutProfile(RARuntime.Instance.RAPlatz.sPoolPath, "ErsteRgNr", VonRgNr, "OP.INI")
                RARuntime.Instance.RAPutProfile("Offene Posten Liste I", "erste RgNr/" + Jahr_FirstRgNr.RARight(2), FirstRgNr, CCommon.OPGLOBALINI)
            Catch ex As Exception
            End Try
        End Sub
        Public Sub Get_Einstellung()
            Dim myFunktionen As New OPFunktionen
            VonRgNr = RARuntime.Instance.RAGetProfile(RARuntime.Instance.RAPlatz.sPoolPath, "ErsteRgNr", "", "OP.INI").Trim
            ' The key takes the last two characters of the current year text, which is the same
            ' suffix Save builds when Jahr_FirstRgNr holds the current year.
            FirstRgNr = RARuntime.Instance.RAGetProfile("Offene Posten Liste I", "erste RgNr/" + Right(Today.Year.ToString, 2), "", CCommon.OPGLOBALINI).Trim
            Try
                If FirstRgNr.Length > 0 Then
                    ' Only a stored number whose leading part matches the current year is split
                    ' into Jahr_FirstRgNr and lfdNr_FirstRgNr; otherwise both keep their earlier
                    ' values, which are empty for a new instance.
                    If FirstRgNr.ToString.RASubString(0, 2) = Year(Today).ToString.RASubString(2) Then
                        Jahr_FirstRgNr = FirstRgNr.ToString.RASubString(0, 2)
                        lfdNr_FirstRgNr = FirstRgNr.ToString.RASubString(2)
                    End If
                Else
                    'mindestens einen Satz anlegen
                    Jahr_FirstRgNr = Year(Today).ToString.RASubString(2)
                    lfdNr_FirstRgNr = "00001"
                    FirstRgNr = Year(Today).ToString.RASubString(2) + "00001"
                End If
            Catch myException As Exception
                ' The message shows only the stack trace, and the method goes on to the next block
                ' after it.
                MessageBox.Show(myException.StackTrace.ToString, "OPliste", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Try
                ' The highest invoice number comes from Get_MaxRgNr for myFunktionen.MaxOP; when
                ' RARight(5) of it is "00000" there is no real invoice yet, and the display text
                ' "keine" is stored instead.
                lastRgNr = myFunktionen.Get_MaxRgNr(myFunktionen.MaxOP)
                If lastRgNr.RARight(5) = "00000" Then
                    lastRgNr = "keine"
                End If
            Catch myException As Exception
                MessageBox.Show(myException.StackTrace.ToString, "OPliste", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub

    End Class

    ''' <summary>
    ''' Pairs an address number with its reminder period; ToString joins both with a tab, so address
    ''' 17 with period 14 gives "17", a tab, then "14".
    ''' </summary>
    Public Class AdrMahnfrist
        Public lAdressnummer As Long
        Public iMahnfrist As Integer
        Public Overrides Function ToString() As String
            Return Me.lAdressnummer.ToString + vbTab + Me.iMahnfrist.ToString
        End Function

    End Class
    'Sonderfristen für Adressen
    Public Class AdrSonderMahnfrist
        Inherits DataTable
        ''' <summary>
        ''' Path of mfrist.xml in the pool's pr\OPliste folder; Fill reads from it and Save writes
        ''' to it.
        ''' </summary>
        Dim path As String
        Public Sub New()
            Me.path = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) + "\pr\OPliste\mfrist.xml"
            ' The table name and the two integer columns Adresse and Frist must match what an
            ' existing mfrist.xml holds, because ReadXml and WriteXml use them.
            Me.TableName = "AdrFrist"
            Me.Columns.Add("Adresse", GetType(Integer))
            Me.Columns.Add("Frist", GetType(Integer))
        End Sub

        ''' <summary>
        ''' Writes the whole table as XML to path and reports any failure as False instead of
        ''' throwing.
        ''' </summary>
        Public Function Save() As Boolean
            Try
                Me.WriteXml(path)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
        'Durch die folgenden Code wird nur ein einziges Mal ausgeführt und gibt die erforderlichen Sonderfristen in die mfrist.xml Datei.
        'Die Mahnfrist mit 0 sind solche Adressen, die nicht mehr gemahnt werden müsssen
        'Die mahnfrist.vb größer 0 sind solche Adressen, die zwar gemahnt werden müssen, aber jedoch über eine Sonderfrist verfügen 
        Public Function Fill() As Boolean
            ' Loads the table from mfrist.xml when it exists; otherwise it builds the rows from
            ' the old files, saves them and deletes those files, so later calls take the XML
            ' branch. With no old entries nothing is written. If Get_AdressMahnfristLesen returns
            ' Nothing after a read error, the Count check throws and Fill returns False.
            Dim AdrList As New List(Of AdrMahnfrist)
            Dim Row As AdrMahnfrist
            Try
                If File.Exists(path) Then
                    'initial wurde die Datei erstellt und alle weiteren Änderung erfolgen über diese Datei
                    Me.ReadXml(path)
                Else
                    AdrList = Get_AdressMahnfristLesen()
                    If AdrList.Count > 0 Then
                        For Each Row In AdrList
                            ' Rows keep list order: the no-reminder addresses with period 0 come
                            ' first, followed by the entries from the binary file.
                            Me.Rows.Add(New Object() {Row.lAdressnummer, Row.iMahnfrist})
                        Next
                        'einmal erstellt werden alle weiteren Änderungen nur noch in dieser Datei erfolgen
                        Me.Save()
                        'zur Sicherheit löschen wir die alten Dateien
                        ' es reicht auch, wenn nomahn.TXT gelöscht wird, weil darin werden die Adressen mit Minusfrist zur besseren Vergleichsmöglichkeit in mfristxml übertragen
                        If File.Exists(path) Then
                            'Fristen waren über mfrist und die Minus fristen waren über nomahn.TXT geregelt
                            File.Delete(RARuntime.Instance.RAPlatz.sPoolPath + "\adr\mfrist")
                            ' The old files are deleted only once the XML file exists; File.Delete
                            ' does nothing for a file that is not there, so a pool that has only
                            ' one of the old files is handled.
                            File.Delete(RARuntime.Instance.RAPlatz.sPoolPath + "\standard\nomahn.txt")
                        End If
                    End If
                End If
            Catch myExpetion As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Starts with the list from AdrNoMahn and adds one entry for each nonzero byte of the
        ''' binary mfrist file, with the byte's position plus one as address number and its value as
        ''' period; bytes 0, 14, 0, 30 give address 2 with 14 and address 4 with 30. On a read error
        ''' it shows the exception and returns Nothing.
        ''' </summary>
        Private Function Get_AdressMahnfristLesen() As List(Of AdrMahnfrist)

            Dim AdrFrist As New AdrMahnfrist
            Dim AdrMahnfristList As New List(Of AdrMahnfrist)
            AdrMahnfristList = AdrNoMahn()
            Dim Filename As String
            Filename = RARuntime.Instance.RAPlatz.sPoolPath + "\adr\mfrist"
            If RARuntime.Instance.RAFileExist(Filename) <> 0 Then
                Try
                    'eingelesenenen Dat.in eine Byte Tabelle übertragen
                    Dim myStream As New FileStream(Filename, FileMode.Open)
                    Dim myReader As New System.IO.BinaryReader(myStream)
                    Dim ialen As Integer = 0
                    Dim ilp As Integer = 1
                    Dim abuf() As Byte
                    Dim ib As Integer
                    ialen = myReader.BaseStream.Length
                    myReader.BaseStream.Position = 0
                    abuf = myReader.ReadBytes(ialen)
                    For i As Integer = 0 To abuf.Length - 1
                        ib = abuf(i)
                        ' A byte converts to a value from 0 to 255, so this test drops only zero
                        ' entries.
                        If ib > 0 Then 'Minusfristen machen keinen Sinn
                            AdrFrist = New AdrMahnfrist
                            AdrFrist.iMahnfrist = ib
                            ' The position in the file is zero-based, so the first byte belongs to
                            ' address 1.
                            AdrFrist.lAdressnummer = i + 1
                            AdrMahnfristList.Add(AdrFrist)
                        End If
                    Next
                    ilp = ilp + 1
                    myReader.Close()
                    myStream.Close()
                Catch ex As Exception
                    MessageBox.Show(ex.ToString)
                    Return Nothing
                End Try
            End If
            Return AdrMahnfristList
        End Function

        ''' <summary>
        ''' Reads nomahn.txt in the system default encoding and splits it at carriage returns; each
        ''' piece becomes an entry with period 0 for the number Val reads from its start. Val skips
        ''' the line feed left from CR LF, so a piece of a line feed followed by "12a" gives 12,
        ''' while blank or non-numeric pieces give 0 and are dropped. After an error the entries
        ''' read so far are returned.
        ''' </summary>
        Private Function AdrNoMahn() As List(Of AdrMahnfrist)
            'Nomahn.txt holen und in eine Tabelle übertragen
            Dim AdrNoMahnFristList As New List(Of AdrMahnfrist)
            Dim AdrFrist As New AdrMahnfrist
            Dim sPath = RARuntime.Instance.RAPlatz.sPoolPath + "\standard\nomahn.txt"
            If IO.File.Exists(sPath) Then
                Try
                    Dim changedData As String = FileIO.FileSystem.ReadAllText(sPath, System.Text.Encoding.Default)
                    Dim TempTxt() As String = changedData.Split(Chr(13))
                    For i = 0 To TempTxt.Length - 1
                        AdrFrist = New AdrMahnfrist()
                        AdrFrist.iMahnfrist = 0
                        AdrFrist.lAdressnummer = CInt(Val(TempTxt(i)))
                        If AdrFrist.lAdressnummer > 0 Then
                            AdrNoMahnFristList.Add(AdrFrist)
                        End If
                    Next
                Catch myexceptio As Exception
                    MessageBox.Show(myexceptio.ToString)
                End Try
            End If
            Return AdrNoMahnFristList
        End Function
    End Class
End Namespace

' erzeugt für jeden OP Einsatz eine Satz in der OPProtocol.xml
' diese dienen der Auswertung des Saldovortrages, die da für eine Übernahme in das Neue Finanzbuchhaltungsprogramm (SAP oder sonstige) notwendig ist
<Serializable()> _
Public Class OPProtocol
    'Meine Erfassungsdatum des neuen Eintrages
    Private Property Erfassungsdatum As Date = Now
    ''' <summary>
    ''' Set from the current runtime user when the object is created, and the entry date takes the
    ''' current time the same way, so each record carries who made it and when.
    ''' </summary>
    Private Property Benutzer As String = RARuntime.Instance.RABenutzer.lNummer.ToString

    ''' <summary>
    ''' These values are private, and within this class only the constructor assigns them.
    ''' </summary>
    Private Property RgNr As String = ""
    Private Property RgBetrag As Decimal = 0
    Private Property Adresse As String = ""
    Private Property Akte As String = ""
    Private Property BetragOffen As Decimal = 0
    Private Property Mahnstufe As String = "0"
    ''' <summary>
    ''' Kept as the text that toStringDatum returns rather than as a Date.
    ''' </summary>
    Private Property LetzteMahnung As String = ""
    Private Property OPTeilsatzID As Integer = 0



    ''' <summary>
    ''' Copies invoice number and invoice amount from the booking, and address, file, open amount,
    ''' reminder level and last reminder date from the entry that listOPBuchTeilSatz returns for
    ''' TeilsatzID; the same TeilsatzID is stored as OPTeilsatzID, so it has to select an existing
    ''' part record.
    ''' </summary>
    Public Sub New(ByVal OP As galvolin.fib.OPliste.OPBuchSatz, ByVal TeilsatzID As Integer)
        Me.RgNr = OP.RgNr
        Me.RgBetrag = OP.RgBetrag
        Me.Akte = OP.listOPBuchTeilSatz(TeilsatzID).Akte
        Me.Adresse = OP.listOPBuchTeilSatz(TeilsatzID).Adresse
        Me.BetragOffen = OP.listOPBuchTeilSatz(TeilsatzID).BetragOffen
        Me.Mahnstufe = OP.listOPBuchTeilSatz(TeilsatzID).Mahnstufe
        Me.LetzteMahnung = toStringDatum(OP.listOPBuchTeilSatz(TeilsatzID).LetzteMahnung)
        Me.OPTeilsatzID = TeilsatzID

    End Sub
End Class
