Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Drawing.Printing
Imports System.Management
Imports galvolin.common.ramain

Namespace Printer

    ''' <summary>
    ''' Basisklasse für verschiedene Druckerfunktionen
    ''' </summary>
    ''' <remarks>Zugriff auf Drucker-Einstellungen u.ä.</remarks>
    Public Class Printer

        ''' <summary>
        ''' Debugausgabe
        ''' </summary>
        Private Shared oXPTrace As galvolin.common.xptrace.XPTrace =
            New galvolin.common.xptrace.XPTrace("out.Printer",
                                                contracts.XPtraceAssemblyDebug.RADebugMethodenparameterEigeneAssembly)

        ''' <summary>
        ''' Orientierung der Drucker (Landscape/Portrait)
        ''' </summary>
        Public Enum PRNORIENTATION As Short
            ''' <summary>
            ''' The members take the values 0, 1 and 2. SetPrinterLandscapeMode writes them straight
            ''' into DEVMODE.dmOrientation. GetPrinterLandscapeMode returns the raw field, so a
            ''' failed read (an all-zero DEVMODE) comes back as DMORIENT_UNKNOWN.
            ''' </summary>
            DMORIENT_UNKNOWN = 0
            DMORIENT_PORTRAIT
            DMORIENT_LANDSCAPE
        End Enum

        ''' <summary>
        ''' Beschreibt einen Druckerschacht
        ''' </summary>
        ''' <remarks>nur im Zusammenhang mit der Schachtsteuerung</remarks>
        Public Class P_Schacht
            ''' <summary>
            ''' Name des Schachts
            ''' </summary>
            Private sSchachtname As String = String.Empty

            ''' <summary>
            ''' Schacht-ID (-1001 und kleiner alternative, ab 0 physikalische Schächte)
            ''' </summary>
            Private iSchachtID As Integer = 0

            ''' <summary>
            ''' Name des Schachts
            ''' </summary>
            Public ReadOnly Property Schachtname As String
                Get
                    Return sSchachtname
                End Get
            End Property

            ''' <summary>
            ''' ID des Schachts
            ''' </summary>
            Public ReadOnly Property SchachtID As Integer
                Get
                    Return iSchachtID
                End Get
            End Property

            ''' <summary>
            ''' Erstellt eine PrinterSchacht-Instanz
            ''' </summary>
            ''' <param name="Printer">Name des <see cref="Printer"/>s</param>
            ''' <param name="Name">Name des Schachts</param>
            ''' <remarks>
            ''' Dieser Konstruktor wird verwendet, um einen vorhandenen Schacht zu definieren (typkonvertieren variabler ID)!<para/>
            ''' Zu gleich dient der Konstruktor als Prüfung, ob der gewünschte Schachtname in den verfügbaren Schächten vorhanden ist.
            ''' </remarks>
            Public Sub New(Printer As String, Name As String)
                ' Stays False when either argument is empty, so an empty printer or tray name also
                ' ends in the exception below rather than an empty instance.
                Dim bFound As Boolean = False

                If Not String.IsNullOrEmpty(Printer) AndAlso Not String.IsNullOrEmpty(Name) Then
                    ' Passing False includes the stored alternative trays, so a name from a
                    ' PrnNNN.inf record also matches and yields its negative ID; the comparison
                    ' below is exact and case-sensitive, and the first match wins if two trays
                    ' share a name.
                    Dim oSchaechte As List(Of P_Schacht) = GetAvailableTrays(Printer, False)
                    For Each chacht As P_Schacht In oSchaechte
                        If chacht.Schachtname = Name Then
                            Me.sSchachtname = Name
                            ' Copies the ID from the matching list entry; reading the private
                            ' field of another instance is allowed because both are P_Schacht.
                            Me.iSchachtID = chacht.iSchachtID
                            bFound = True
                            Exit For
                        End If
                    Next
                End If

                If Not bFound Then
                    ' Thrown for an empty argument or an unknown name alike, so callers that only
                    ' want a lookup without an exception should use GetPrinterTray(String,
                    ' String), which returns 0 instead.
                    Throw New Exception("Schachtname <" & Name & "> zum Drucker <" & Printer & "> nicht gefunden")
                End If

            End Sub

            ''' <summary>
            ''' Erstellt eine PrinterSchacht-Instanz
            ''' </summary>
            ''' <param name="Name">Name des <see cref="P_Schacht"/>s</param>
            ''' <param name="ID">ID dessen</param>
            ''' <remarks>
            ''' Dieser Konstruktor wird verwendet, einen Schacht neu zu definieren
            ''' </remarks>
            Public Sub New(Name As String, ID As Integer)

                ' No lookup or range check happens here; GetAvailableTrays uses this constructor
                ' both for physical sources (RawKind as ID) and for alternative entries (IDs
                ' -1001, -1002, ...).
                Me.sSchachtname = Name
                Me.iSchachtID = ID

            End Sub

            ''' <summary>
            ''' Liefert den stringrepräsentierenden Wert des Schachts
            ''' </summary>
            ''' <returns>Name des Schachts</returns>
            Public Overrides Function ToString() As String

                ' Returning the name lets a list of P_Schacht objects display as tray names
                ' wherever ToString is used for text.
                Return Schachtname

            End Function

        End Class

        ''' <summary>
        ''' DEVMODE-Struct der Printer-Settings - globale Variable
        ''' </summary>
        Public Shared iExtDevModePtr As IntPtr = IntPtr.Zero

        ''' <summary>
        ''' Kopie des erweiterten Devmode für Modifikationen
        ''' </summary>
        Public Shared oExtDevMode As Byte() = Nothing
        ''' <summary>
        ''' Filled by SetAlternativenSchacht with the APIPrinter buffer read just before the
        ''' alternative DEVMODE was applied; it has the same full-byte layout that
        ''' RestorePrinterSettings accepts.
        ''' </summary>
        Public Shared oOldExtDevMode As Byte() = Nothing


#Region " ProgramStart"

        ''' <summary>
        ''' Zeigt den Eigenschaften-Dialog eines Druckers an
        ''' </summary>
        ''' <remarks>
        ''' Ohne Druckername wird der Standarddrucker verwendet.
        ''' </remarks>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <param name="hWnd">HWND des übergeordneten Fensters</param>
        ''' <returns>Ergebnis des Dialogs</returns>
        Public Shared Function ShowPrinterProperties(ByVal sPrinterName As String,
                                                     ByVal hWnd As IntPtr) As Integer

            ' The APIPrinter instance holds the printer handle only for the duration of its
            ' ShowPrinterProperties call.
            Dim oAPIPrinter As New APIPrinter

            ' An empty name falls back to the name a fresh PrintDocument reports as the default
            ' printer.
            If String.IsNullOrEmpty(sPrinterName) Then
                sPrinterName = Printer.GetDefaultPrinter()
            End If

            ' Not wrapped in Try: if OpenPrinter fails, the Win32Exception raised inside
            ' APIPrinter reaches the caller of this method.
            Return oAPIPrinter.ShowPrinterProperties(sPrinterName, hWnd)

        End Function

        ''' <summary>
        ''' Zeigt die erweiterten Druckereinstellungen (printui) an
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        Public Shared Sub ShowExtendedPrinterProperties(sPrinterName As String)

            Dim oRAclsProgramStart As New RAclsProgramStart

            ' Builds the full path of rundll32.exe in the Windows system directory so the search
            ' path plays no part in which program starts.
            Dim sWindowsSystem32 As String = System.Environment.SystemDirectory &
                                             Path.DirectorySeparatorChar & "rundll32.exe"

            ' Asks RAclsProgramStart to start the process through CreateProcess and to wait for it
            ' to end before RAExecute returns.
            oRAclsProgramStart.bUseCreateProcess = True
            oRAclsProgramStart.bWaitForTerminate = True
            ' Double quotes are removed from the name so that it can be wrapped in one pair of
            ' quotes and reach printui as a single /n argument even when it contains spaces.
            oRAclsProgramStart.sParameter = "printui.dll,PrintUIEntry /e /n """ & Replace(sPrinterName, """", "") & """"
            oRAclsProgramStart.RAExecute(sWindowsSystem32, AppWinStyle.NormalFocus)


        End Sub


#End Region

#Region "Drucker - Allgemeines"

        ''' <summary>
        ''' Liefert eine Liste der verfügbaren Drucker
        ''' </summary>
        ''' <returns>Liste der Drucker (oder leere Liste)</returns>
        Public Shared Function GetAvailablePrinters() As List(Of String)

            ' Returned even on failure, so callers always get a list; an error part-way through
            ' the enumeration leaves the names read so far.
            Dim oListOfPrinters As New List(Of String)

            Try
                ' InstalledPrinters yields the names the spooler knows for this user, local and
                ' connected network printers alike.
                For Each sPrinter As String In PrinterSettings.InstalledPrinters
                    oListOfPrinters.Add(sPrinter)
                Next

            Catch ex As Exception

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then

                    oXPTrace.Monitor("GetAvailablePrinters",
                                     "Fehler",
                                     ex.Message)

                End If

            End Try

            ' An empty list means either no printers or an enumeration error; only the trace tells
            ' them apart.
            Return oListOfPrinters

        End Function

        ''' <summary>
        ''' Lesen des aktuellen Drucker für den Benutzer
        ''' </summary>
        ''' <param name="bWithDevice">mit Gerät ?</param>
        ''' <returns>aktueller Drucker</returns>
        Public Shared Function GetDefaultPrinter(Optional bWithDevice As Boolean = False) As String

            ' Stays empty if creating the PrintDocument fails, so an empty string is the failure
            ' result.
            Dim sPrinter As String = String.Empty

            Try

                ' A new PrintDocument's settings point at the user's default printer, which is how
                ' the default name is obtained without any API call.
                Dim oPrintDocument As PrintDocument = New PrintDocument
                sPrinter = oPrintDocument.PrinterSettings.PrinterName
                oPrintDocument = Nothing

                ' With bWithDevice the port part from the profile's device entry is appended, e.g.
                ' a device entry "Desk,winspool,Ne01:" gives "Desk on Ne01:".
                If bWithDevice Then

                    Dim oRAAPIPrinter As APIPrinter = New APIPrinter
                    ' If the profile entry has no comma, GetDefaultPrinterDevice returns an empty
                    ' string and the result ends in " on ".
                    sPrinter &= " on " & oRAAPIPrinter.GetDefaultPrinterDevice()

                End If

            Catch ex As Exception

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then

                    oXPTrace.Monitor("GetDefaultPrinter",
                                     "Fehler",
                                     ex.Message)

                End If

            End Try

            ' If the exception happens after the name was read, the name is returned without the
            ' device suffix.
            Return sPrinter

        End Function

        ''' <summary>
        ''' Prüft, ob der spezifierte Printer ein Duplexdrucker ist.
        ''' </summary>
        ''' <param name="sPrinterName">Druckername (GUI)</param>
        ''' <returns>True bei Duplexfähigkeit, sonst False</returns>
        Public Shared Function IsDuplexPrinter(ByVal sPrinterName As String) As Boolean

            ' Fetched before the name check; GetPrinterSettings itself returns Nothing for an
            ' empty name, so this is harmless when the Else branch below is taken.
            Dim oPrinterSetting As PrinterSettings = GetPrinterSettings(sPrinterName)
            ' Stays False for an empty name, an unknown or invalid printer, missing settings or
            ' any exception, so False does not prove the device is simplex-only.
            Dim bIsDuplex As Boolean = False

            If Not String.IsNullOrEmpty(sPrinterName) Then

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameter) Then
                    oXPTrace.Monitor("IsDuplexPrinter",
                                     "Drucker: " & sPrinterName)
                End If

                Try
                    If Not oPrinterSetting Is Nothing Then

                        If oPrinterSetting.IsValid Then
                            ' CanDuplex is the driver's capability flag, independent of the duplex
                            ' mode currently selected.
                            bIsDuplex = oPrinterSetting.CanDuplex
                        End If
                    Else

                        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                            oXPTrace.Monitor("IsDuplexPrinter", "Keine Settings bekommen")
                        End If

                    End If
                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("IsDuplexPrinter",
                                         "Fehler",
                                         ex.Message)

                    End If

                End Try
            Else

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameter) Then
                    oXPTrace.Monitor("IsDuplexPrinter",
                                     "kein Druckername")
                End If

            End If

            ' The result is traced in every path, including the empty-name path.
            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameterResult) Then
                oXPTrace.Monitor("IsDuplexPrinter",
                                 "Result: " & bIsDuplex.ToString())
            End If


            Return bIsDuplex

        End Function

        ''' <summary>
        ''' Liefert die Einstellungen des angegebenen Druckers
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <returns>Einstellungen oder Nothing, wenn der Drucker ungültig ist</returns>
        Public Shared Function GetPrinterSettings(sPrinterName As String) As PrinterSettings

            ' Remains Nothing for an empty name, so Nothing is the "no printer" result for callers
            ' such as IsDuplexPrinter and SetPrinterDuplex.
            Dim oPrinterSettings As PrinterSettings = Nothing

            If Not String.IsNullOrEmpty(sPrinterName) Then

                Try

                    ' A new PrintDocument starts on the default printer; each call builds its own
                    ' PrinterSettings object, so changes made to one returned object do not appear
                    ' in the result of a later call.
                    Dim oPrintDocument As New PrintDocument
                    oPrinterSettings = oPrintDocument.PrinterSettings

                    ' Only a different name is switched and validated; when the requested name is
                    ' already the default printer the settings are returned as they are, without
                    ' the IsValid check.
                    If oPrinterSettings.PrinterName <> sPrinterName Then

                        ' Assigning PrinterName makes PrinterSettings re-read the named printer;
                        ' an unknown name does not throw here but makes IsValid False.
                        oPrinterSettings.PrinterName = sPrinterName

                        If oPrinterSettings IsNot Nothing AndAlso Not oPrinterSettings.IsValid Then
                            ' Invalid printers become Nothing so callers only have to test for
                            ' Nothing.
                            oPrinterSettings = Nothing
                        End If

                    End If

                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("GetPrinterSettings",
                                         "Fehler",
                                         ex.Message)
                    End If

                End Try

            End If

            Return oPrinterSettings

        End Function

        ''' <summary>
        ''' Setzen des Duplexmodus, sofern möglich.
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <param name="iDuplex"><see cref="Duplex"/> Einstellung, die gesetzt werden soll</param>
        ''' <returns>true bei Erfolg, sonst false</returns>
        ''' <remarks>
        ''' Temporäre Einstellung für den laufend betriebenen Driver (Druckeinstellung)
        ''' </remarks>
        Public Shared Function SetPrinterDuplex(ByVal sPrinterName As String, iDuplex As Duplex,
                                                Optional bUseAPI As Boolean = False) As Boolean

            ' Without bUseAPI, success means only that a PrinterSettings object was obtained and
            ' its Duplex assigned; with bUseAPI the value is replaced by the result of the spooler
            ' write.
            Dim bSuccess As Boolean = False

            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameter) Then
                oXPTrace.Monitor("SetPrinterDuplex",
                                 "UseAPI: " & bUseAPI.ToString())
            End If

            Try
                If Not String.IsNullOrEmpty(sPrinterName) Then

                    If oXPTrace.RADebugFlag() Then
                        oXPTrace.Monitor("SetPrinterDuplex",
                                         "Drucker", sPrinterName)
                    End If

                    ' Returns Nothing for an empty name, an invalid printer or an error, which
                    ' leads to the "no settings" trace below.
                    Dim oPrinterSetting As PrinterSettings = GetPrinterSettings(sPrinterName)

                    If oPrinterSetting IsNot Nothing Then

                        ' Sets Duplex on the PrinterSettings instance created for this call, which
                        ' fits the remark that the setting is temporary.
                        oPrinterSetting.Duplex = iDuplex
                        bSuccess = True

                        If bUseAPI Then

                            Dim oAPIPrinter As New APIPrinter

                            If oXPTrace.RADebugFlag() Then
                                oXPTrace.Monitor("SetPrinterDuplex",
                                                 "Benutze API zum Setzen")
                            End If

                            ' APIPrinter.SetPrinterDuplex writes the duplex byte into the driver's
                            ' full DEVMODE buffer and stores it with SetPrinter; Duplex.Default
                            ' (-1) cannot be converted to a byte there and yields False.
                            bSuccess = oAPIPrinter.SetPrinterDuplex(sPrinterName, iDuplex)
                        End If

                    Else

                        If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                            oXPTrace.Monitor("SetPrinterDuplex",
                                             "Keine Settings erhalten...")
                        End If

                    End If
                Else

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("SetPrinterDuplex",
                                         "Drucker leer"
                        )
                    End If

                End If
            Catch ex As Exception

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                    oXPTrace.Monitor("SetPrinterDuplex",
                                     "Fehler",
                                     ex.Message)
                    oXPTrace.Monitor("SetPrinterDuplex",
                                     "Versuche ohne API")

                    SetPrinterDuplex(sPrinterName, iDuplex, False)
                End If

            End Try

            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameterResult) Then
                oXPTrace.Monitor("SetPrinterDuplex",
                                 "Result: " & bSuccess.ToString())
            End If

            Return bSuccess

        End Function

        ''' <summary>
        ''' Liest den aktuellen Duplexmodus des Druckers aus
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <param name="bUseAPI">API benutzen ?</param>
        ''' <returns>aktuell gesetzter <see cref="Duplex"/> modus</returns>
        Public Shared Function GetPrinterDuplex(ByVal sPrinterName As String,
                                                Optional bUseAPI As Boolean = False) As Duplex

            ' Duplex.Default (-1 in System.Drawing.Printing) is the fallback for every path that
            ' cannot determine a mode.
            Dim iDuplex As Duplex = Duplex.Default

            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameter) Then
                oXPTrace.Monitor("GetPrinterDuplex",
                                 "UseAPI: " & bUseAPI.ToString())
            End If

            If bUseAPI Then

                Dim oDevmode As APIPrinter.DEVMODE
                Dim oAPIPrinter As New APIPrinter

                Try

                    ' A failed read inside APIPrinter is caught there and returns an all-zero
                    ' DEVMODE, so its device name field is empty or Nothing.
                    oDevmode = oAPIPrinter.GetAPIPrinterSettings(sPrinterName)

                    ' Only a DEVMODE that was actually read carries a device name, so this
                    ' separates real data from the zeroed result of a failed read.
                    If oDevmode.dmDeviceName.Trim() <> String.Empty Then

                        ' The driver's raw dmDuplex uses 1 to 3 for simplex, vertical and
                        ' horizontal, the same numbers as the Duplex enum; e.g. dmDuplex 2 becomes
                        ' Duplex.Vertical, while 0, -1 or an unexpected 7 all become
                        ' Duplex.Default.
                        Select Case oDevmode.dmDuplex
                            Case Duplex.Default, 0
                                iDuplex = Duplex.Default
                            Case 1 To 3
                                iDuplex = CType(oDevmode.dmDuplex, Duplex)
                            Case Else
                                iDuplex = Duplex.Default
                        End Select

                    Else
                        iDuplex = Duplex.Default
                    End If

                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("GetPrinterDuplex",
                                         "Fehler",
                                         ex.Message)

                        oXPTrace.Monitor("GetPrinterDuplex",
                                         "Versuche erneut ohne API")

                        ' Falls back to the PrinterSettings path, which does not use the spooler
                        ' DEVMODE at all.
                        iDuplex = GetPrinterDuplex(sPrinterName, False)
                    End If


                End Try

            Else

                ' For printers that report no duplex capability the mode is not read at all and
                ' Default is returned.
                If Not IsDuplexPrinter(sPrinterName) Then

                    iDuplex = Duplex.Default
                Else

                    Dim oPrinterSetting As PrinterSettings = GetPrinterSettings(sPrinterName)

                    If oPrinterSetting IsNot Nothing Then

                        ' PrinterSettings.Duplex reflects the driver default for this freshly
                        ' created settings object, not a value set earlier through
                        ' SetPrinterDuplex without bUseAPI.
                        iDuplex = oPrinterSetting.Duplex

                    End If


                End If
            End If

            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameterResult) Then
                oXPTrace.Monitor("GetPrinterDuplex",
                                 "Result: " & iDuplex.ToString())
            End If

            Return iDuplex

        End Function


#End Region

#Region "Drucker - Schachtsteuerung"

        ''' <summary>
        ''' Liefert eine liste der verfügbaren Schächte eines Druckers
        ''' </summary>
        ''' <param name="sPrinterName">Druckername (GUI)</param>
        ''' <param name="bOhneAlternativ">ohne alternative Schachtdefinitionen</param>
        ''' <returns>Liste der Schächte</returns>
        Public Shared Function GetAvailableTrays(sPrinterName As String, Optional bOhneAlternativ As Boolean = False) As List(Of P_Schacht)

            ' The list is returned as built so far, even after an exception, so a partial list is
            ' possible.
            Dim oTrays As New List(Of P_Schacht)
            ' A new PrinterSettings starts on the default printer; it is pointed at sPrinterName
            ' below before any paper source is read.
            Dim oSetting As New PrinterSettings
            Dim oPaperSource As PaperSource
            Dim oAlternateCtrl As New APIPrinter.AltCtrlDef
            Dim CtrlDef As APIPrinter.CtrlDefinition
            Dim bAlternateFound As Boolean = False
            Dim i As Integer

            Try

                If Not String.IsNullOrEmpty(sPrinterName) Then

                    oSetting.PrinterName = sPrinterName

                    If oSetting.IsValid Then

                        ' PaperSources lists the trays the driver reports; RawKind is the driver's
                        ' numeric tray code and becomes the P_Schacht ID.
                        For Each oPaperSource In oSetting.PaperSources

                            ' When the RADat(256) string contains the letter l, every paper source
                            ' is listed regardless of its RawKind.
                            If RARuntime.Instance.RADat(256).Contains("l") Then

                                oXPTrace.Monitor("GetAvailableTrays",
                                                 "ungefiltert wegen 256: I")

                                oTrays.Add(New P_Schacht(oPaperSource.SourceName, oPaperSource.RawKind))
                            Else

                                oXPTrace.Monitor("GetAvailableTrays",
                                                 "gefiltert")

                                ' Otherwise only sources with RawKind below 1000 are kept, e.g. a
                                ' source with RawKind 1001 is left out.
                                If oPaperSource.RawKind < 1000 Then

                                    oXPTrace.Monitor("GetAvailableTrays",
                                                     "Schacht: " & oPaperSource.SourceName)

                                    oTrays.Add(New P_Schacht(oPaperSource.SourceName, oPaperSource.RawKind))
                                End If
                            End If
                        Next

                        ' Alternative trays are added unless the caller asks to leave them out;
                        ' the P_Schacht constructor passes False so that alternative names can be
                        ' matched too.
                        If Not bOhneAlternativ Then

                            oXPTrace.Monitor("GetAvailableTrays",
                                             "Prüfung auf alternative Schachtsteuerung")

                            ' Returns an empty AltCtrlDef (t_TrayU Nothing) when the printer has
                            ' no Printer.inf entry or its PrnNNN.inf cannot be read.
                            oAlternateCtrl = ReadAlternativePrinterControl(sPrinterName)

                            If Not oAlternateCtrl.t_TrayU Is Nothing Then

                                oXPTrace.Monitor("GetAvailableTrays",
                                                 "Alternativdefinition gefunden")

                                For Each CtrlDef In oAlternateCtrl.t_TrayU

                                    oXPTrace.Monitor("GetAvailableTrays",
                                                     "Alternativschacht " & CtrlDef.cTrayName)

                                    ' The ID encodes the record position: the first record gets
                                    ' -1001, the second -1002, and SetAlternativenSchacht reverses
                                    ' this with Abs(ID) - 1001; Array.IndexOf compares by value,
                                    ' so two identical records would receive the same ID.
                                    oTrays.Add(New P_Schacht(CtrlDef.cTrayName, -(Array.IndexOf(oAlternateCtrl.t_TrayU, CtrlDef) + 1001)))
                                    bAlternateFound = True
                                Next

                            End If

                            If bAlternateFound Then

                                ' Runs backwards so that RemoveAt does not shift entries that have
                                ' not yet been visited.
                                For i = oTrays.Count - 1 To 0 Step -1

                                    ' Once alternatives exist, physical trays with IDs 0 to 1000
                                    ' are dropped, leaving the alternative entries plus any
                                    ' unfiltered sources with RawKind 1001 or more.
                                    If oTrays(i).SchachtID >= 0 AndAlso oTrays(i).SchachtID < 1001 Then

                                        oXPTrace.Monitor("GetAvailableTrays",
                                                         "Lösche physikalischen Schacht " & oTrays(i).Schachtname)

                                        oTrays.RemoveAt(i)
                                    End If

                                Next

                            End If

                        End If

                    End If
                End If

            Catch ex As Exception

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                    oXPTrace.Monitor("GetAvailableTrays",
                                     "Fehler",
                                     ex.Message)
                End If

            End Try

            Return oTrays

        End Function

        ''' <summary>
        ''' Liefert den Devmode des Druckers (DEVMODE Struktur mit Treiberdaten)
        ''' </summary>
        ''' <param name="sPrinterName">Drucker Name (GUI)</param>
        ''' <returns>DEVMODE-Struktur</returns>
        Public Shared Function GetPrinterDEVMODESettings(ByVal sPrinterName As String) As Byte()

            ' Stays Nothing only until the Try completes; every path below assigns an array.
            Dim dmBuffer As Byte() = Nothing
            Dim oRAAPIPrinter As APIPrinter

            Try

                oRAAPIPrinter = New APIPrinter
                ' bClosePrinter True closes the handle and frees the unmanaged blocks, but
                ' DevModeBuffer keeps the managed copy of the full DEVMODE including the
                ' driver-private bytes.
                oRAAPIPrinter.GetAPIPrinterSettings(sPrinterName, True)

                ' Copies into a new array so that the result does not depend on the APIPrinter
                ' instance after it goes out of scope.
                ReDim dmBuffer(oRAAPIPrinter.DevModeBuffer.Length - 1)
                Array.Copy(oRAAPIPrinter.DevModeBuffer, dmBuffer, oRAAPIPrinter.DevModeBuffer.Length)


            Catch ex As Exception

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                    oXPTrace.Monitor("GetPrinterDEVMODESettings",
                                     "Fehler",
                                     ex.Message)
                End If

                ' When the read failed, DevModeBuffer is Nothing and the Length access above
                ' throws; the caller then gets a one-byte array instead of Nothing.
                ReDim dmBuffer(0)

            End Try

            Return dmBuffer

        End Function

        ''' <summary>
        ''' Liefert den Schacht zur angegebenen Schacht-ID
        ''' </summary>
        ''' <param name="sPrinterName">Drucker Name (GUI)</param>
        ''' <param name="iTrayID">Schacht-ID (negativ: aktuell eingestellter Schacht)</param>
        ''' <returns>Schacht</returns>
        Public Shared Function GetPrinterTray(sPrinterName As String, iTrayID As Integer) As PaperSource

            ' Nothing means an empty name, missing settings or no paper source with the requested
            ' RawKind.
            Dim oSchacht As PaperSource = Nothing
            Dim oPrinterSettings As PrinterSettings

            If Not String.IsNullOrEmpty(sPrinterName) Then

                ' Non-negative IDs are matched against the driver's RawKind values; negative IDs
                ' mean "whatever source the DEVMODE currently selects".
                If iTrayID >= 0 Then

                    oPrinterSettings = GetPrinterSettings(sPrinterName)

                    If oPrinterSettings IsNot Nothing Then

                        For Each Paperlist As PaperSource In oPrinterSettings.PaperSources
                            ' The first source whose RawKind equals the ID wins, e.g. ID 7 returns
                            ' the source the driver reports with RawKind 7.
                            If Paperlist.RawKind = iTrayID Then

                                oSchacht = Paperlist
                                Exit For

                            End If
                        Next

                    End If

                Else

                    Dim oAPIPrinter As New APIPrinter
                    Dim oAPIDevMode As APIPrinter.DEVMODE

                    ' A failed read yields an all-zero DEVMODE, so the recursive call then
                    ' searches for RawKind 0.
                    oAPIDevMode = oAPIPrinter.GetAPIPrinterSettings(sPrinterName)

                    ' Re-enters this method with the driver's current dmDefaultSource, e.g. -1
                    ' with a current source of 15 looks up RawKind 15.
                    oSchacht = Printer.GetPrinterTray(sPrinterName, oAPIDevMode.dmDefaultSource)

                End If

            Else

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                    oXPTrace.Monitor("GetPrinterTray",
                                     "Druckername leer")
                End If

            End If

            Return oSchacht

        End Function

        ''' <summary>
        ''' Liefert die Schacht-ID zum angegebenen Schachtnamen
        ''' </summary>
        ''' <param name="sPrinterName">Drucker Name (GUI)</param>
        ''' <param name="sTray">Schachtname</param>
        ''' <returns>Schacht-ID oder 0</returns>
        Public Shared Function GetPrinterTray(sPrinterName As String, sTray As String) As Integer

            ' 0 is returned both for "not found" and for empty arguments, so a physical tray whose
            ' ID is 0 cannot be told apart from a failure.
            Dim iTrayID As Integer = 0
            Dim oTrays As List(Of P_Schacht)
            Dim oTray As P_Schacht

            Try

                ' Or evaluates both tests, which is harmless because String.IsNullOrEmpty has no
                ' side effects.
                If Not (String.IsNullOrEmpty(sPrinterName) Or String.IsNullOrEmpty(sTray)) Then

                    ' Includes alternative trays, so a stored tray name resolves to its negative
                    ' ID (-1001 and below), which SetPrinterTray accepts.
                    oTrays = GetAvailableTrays(sPrinterName, False)

                    If oTrays IsNot Nothing Then

                        For Each oTray In oTrays
                            ' Exact, case-sensitive name match; the first tray with that name
                            ' wins.
                            If oTray.Schachtname = sTray Then
                                iTrayID = oTray.SchachtID
                                Exit For
                            End If
                        Next

                    End If

                Else

                    ' Both checks run, so when both names are empty both trace lines are written.
                    If String.IsNullOrEmpty(sPrinterName) AndAlso oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("GetPrinterTray",
                                         "Drucker leer")
                    End If

                    If String.IsNullOrEmpty(sTray) AndAlso oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("GetPrinterTray",
                                         "Schacht leer")
                    End If

                End If

            Catch ex As Exception

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                    oXPTrace.Monitor("GetPrinterTray",
                                     "Fehler",
                                     ex.Message)
                End If

            End Try

            Return iTrayID

        End Function

        ''' <summary>
        ''' Alternativenen Schacht setzen
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <param name="iPrnNumber">laufende Printer-GlobalNR</param>
        ''' <param name="iSchachtID">SchachtID (-1001 und kleiner !)</param>
        ''' <returns>gesetzter Schacht</returns>
        ''' <remarks>
        ''' SchachtID ist eine Negativzahl (-1001 und kleiner)
        ''' </remarks>
        Private Shared Function SetAlternativenSchacht(ByVal sPrinterName As String,
                                                       ByVal iPrnNumber As Integer,
                                                       ByVal iSchachtID As Integer) As PaperSource

            ' Nothing is returned when no definition exists, the printer has no settings, or
            ' anything in the Try fails.
            Dim oSchacht As PaperSource = Nothing
            Dim oPrinter As APIPrinter.AltCtrlDef
            Dim oPrinterSetting As PrinterSettings
            Dim iTrayNr As Integer
            ' The managed pair of DEVMODE and driver bytes that is assembled into one contiguous
            ' buffer below.
            Dim oExtendedDevMode As New APIPrinter.ExtDEVMODE


            '' Prüfung d. iSchachtID
            If iSchachtID > -1001 Then
                ' Thrown outside the Try, so it reaches SetPrinterTray, whose outer Catch traces
                ' it and returns False.
                Throw New Exception("Ungültige SchachtID")
            End If


            ''Alternative Druckersteuerung lesen
            Try


                ' iPrnNumber is the Printer.inf line index found by ExistAlternativeControl, which
                ' selects the PrnNNN.inf file.
                oPrinter = ReadAlternativeControlDefinition(iPrnNumber)

                If Not oPrinter.t_TrayU Is Nothing Then

                    oPrinterSetting = GetPrinterSettings(sPrinterName)

                    If Not oPrinterSetting Is Nothing Then

                        ' Reverses the ID encoding of GetAvailableTrays: -1001 gives record 0 and
                        ' -1003 gives record 2; an ID beyond the stored records throws
                        ' IndexOutOfRangeException and ends in the Catch with Nothing.
                        iTrayNr = Math.Abs(iSchachtID) - 1001


                        ' A stored DEVMODE is only reused when its header still matches the
                        ' installed driver, because its driver-private bytes depend on that
                        ' driver.
                        If CheckDriverVersion(sPrinterName,
                                              oPrinter.t_TrayU(iTrayNr)) Then

                            oExtendedDevMode.DEVMODE = oPrinter.t_TrayU(iTrayNr).DEVMODE

                            ' dmDriverExtraData starts as Nothing; ReDim Preserve sizes it to
                            ' dmDriverExtra bytes, and a value of 0 leaves an empty array.
                            ReDim Preserve oExtendedDevMode.dmDriverExtraData(oExtendedDevMode.DEVMODE.dmDriverExtra - 1)

                            Array.Copy(oPrinter.t_TrayU(iTrayNr).dmExtraData, oExtendedDevMode.dmDriverExtraData, oExtendedDevMode.DEVMODE.dmDriverExtra)

                            ' BuildArray marshals only the public DEVMODE fields, so the driver
                            ' bytes have to be appended separately below.
                            Dim oDevMode As Byte() = BuildArray(oExtendedDevMode.DEVMODE)

                            ' The combined buffer is the public part followed directly by the
                            ' driver bytes, e.g. a public part of 220 bytes and 500 extra bytes
                            ' gives a 720-byte buffer with the extras at offset 220.
                            Dim oExDevMode(oDevMode.Length + oExtendedDevMode.dmDriverExtraData.Length - 1) As Byte

                            Array.Copy(oDevMode, oExDevMode, oDevMode.Length)
                            ' ConstrainedCopy appends the driver bytes right after the public
                            ' part.
                            Array.ConstrainedCopy(oExtendedDevMode.dmDriverExtraData, 0, oExDevMode, oDevMode.Length, oExtendedDevMode.dmDriverExtraData.Length)

                            ' Kept in the shared field so the last applied alternative buffer
                            ' stays available after this call.
                            oExtDevMode = oExDevMode

                            Try

                                Dim oAPIPrinter As New APIPrinter
                                ' The byte-array overload copies the buffer into unmanaged memory
                                ' and applies it with SetPrinter level 2; its failures are traced
                                ' here without changing the result.
                                oAPIPrinter.ChangePrinterSetting(sPrinterName,
                                                                 oExDevMode)
                                ' DevModeBuffer was filled by the read inside
                                ' ChangePrinterSetting, before the new DEVMODE was applied, so
                                ' this holds the printer's previous full DEVMODE.
                                oOldExtDevMode = oAPIPrinter.DevModeBuffer

                            Catch ex As Exception

                                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                                    oXPTrace.Monitor("SetAlternativenSchacht",
                                                     "Fehler API",
                                                     ex.Message)
                                End If

                            End Try

                            ' Resolves the PaperSource from the stored DEVMODE's source; if that
                            ' value is not a physical RawKind of the printer, the result is
                            ' Nothing.
                            oSchacht = GetPrinterTray(sPrinterName, oExtendedDevMode.DEVMODE.dmDefaultSource)

                        Else

                            '' Wenn Driver-Änderung, dann Standard
                            oSchacht = oPrinterSetting.DefaultPageSettings.PaperSource

                        End If

                    End If

                End If

            Catch ex As Exception

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                    oXPTrace.Monitor("SetAlternativenSchacht",
                                     "Fehler",
                                     ex.Message)
                End If

            End Try

            Return oSchacht

        End Function

        ''' <summary>
        ''' Setzt den Papiereinzug auf angegebenen Schacht
        ''' </summary>
        ''' <param name="sPrinterName">Druckername(GUI)</param>
        ''' <param name="iSchachtID">ID des Einzugs</param>
        ''' <returns>True bei Erfolg</returns>
        Public Shared Function SetPrinterTray(ByVal sPrinterName As String,
                                              iSchachtID As Integer) As Boolean
            ' Stays False for an empty printer name or an unregistered printer with a negative ID.
            Dim bSuccess As Boolean = False
            Dim dm As APIPrinter.DEVMODE
            Dim iGlobalNr As Integer

            If Not String.IsNullOrEmpty(sPrinterName) Then

                Try
                    ' Negative IDs can only refer to stored alternative trays, so they need a
                    ' Printer.inf entry for this printer.
                    If iSchachtID < 0 Then

                        ' Fills iGlobalNr with the Printer.inf line index used to select
                        ' PrnNNN.inf.
                        If ExistAlternativeControl(sPrinterName, iGlobalNr) Then

                            Dim oResult As PaperSource = SetAlternativenSchacht(sPrinterName, iGlobalNr, iSchachtID)

                            If Not oResult Is Nothing Then
                                bSuccess = True
                            End If

                        Else
                            ' Caught by the outer Catch below, so the caller sees False rather
                            ' than an exception.
                            Throw New Exception("ungültige SchachtID")
                        End If

                    Else

                        Try
                            Dim oAPIPrinter As New APIPrinter
                            ' Reads the current DEVMODE so that the untouched fields keep the
                            ' driver's values.
                            dm = oAPIPrinter.GetAPIPrinterSettings(sPrinterName)

                            ' CShort throws OverflowException for IDs above 32767, which the inner
                            ' Catch traces.
                            dm.dmDefaultSource = CShort(iSchachtID)
                            ' The DEVMODE overload re-reads the printer and copies only source,
                            ' orientation, paper size and duplex; it refuses a DEVMODE whose
                            ' dmDuplex is outside 1 to 3.
                            oAPIPrinter.ChangePrinterSetting(sPrinterName, dm)

                            bSuccess = True
                        Catch ex As Exception

                            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                                oXPTrace.Monitor("SetPrinterTray",
                                                 "Fehler",
                                                 ex.Message)
                            End If

                        End Try

                    End If
                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("SetPrinterTray",
                                         "Fehler",
                                         ex.Message)
                    End If

                End Try

            End If


            Return bSuccess

        End Function

#End Region

#Region "Druckeraufruf"

        ''' <summary>
        ''' Driverversion überprüfen
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <param name="oDef">Def. der Driverversion</param>
        ''' <returns>True, wenn die Treiberversion unverändert ist</returns>
        Private Shared Function CheckDriverVersion(ByVal sPrinterName As String, ByVal oDef As APIPrinter.CtrlDefinition) As Boolean

            ' False is also returned on any exception, in which case no message is shown.
            Dim bsuccess As Boolean = False
            Dim curDriverVersion As APIPrinter.DEVMODE

            Try

                Dim oAPIPrinter As New APIPrinter

                ' A failed read yields an all-zero DEVMODE, which differs from any stored header
                ' and so also triggers the message.
                curDriverVersion = oAPIPrinter.GetAPIPrinterSettings(sPrinterName)

                ' Spec version, driver version, public size and driver-extra size must all match;
                ' the driver bytes of a stored DEVMODE are only meaningful to the same driver
                ' layout.
                If (curDriverVersion.dmSpecVersion <> oDef.DEVMODE.dmSpecVersion) _
                Or (curDriverVersion.dmDriverVersion <> oDef.DEVMODE.dmDriverVersion) _
                Or (curDriverVersion.dmSize <> oDef.DEVMODE.dmSize) _
                Or (curDriverVersion.dmDriverExtra <> oDef.DEVMODE.dmDriverExtra) Then

                    ' Shows a modal message box, so this check blocks the calling thread until the
                    ' user closes it.
                    MsgBox("Die Treibereinstellungen haben sich geändert!" & vbNewLine &
                           "Sie müssen die alternativen Treibereinstellungen neu vornehmen" & vbNewLine &
                           "um die Steuerung zu aktivieren!", MsgBoxStyle.Critical, "Contoso Druckersteuerung")

                    bsuccess = False

                Else
                    bsuccess = True

                End If

            Catch ex As Exception

                bsuccess = False

            End Try

            Return bsuccess
        End Function

        ''' <summary>
        ''' Lesen der aktuellen Einstellung des Drucker (Alternative Steuerung)
        ''' </summary>
        ''' <param name="sDruckername">Drucker Name (GUI)</param>
        ''' <returns>AltCtrlDef</returns>
        Friend Shared Function ReadAlternativePrinterControl(sDruckername As String) As APIPrinter.AltCtrlDef

            ' -1 marks "no entry"; ExistAlternativeControl overwrites it.
            Dim iNum As Integer = -1
            ' The default value (t_TrayU Nothing, names Nothing) is the "no alternative control"
            ' result that callers test for.
            Dim oAlternateCtrl As New APIPrinter.AltCtrlDef

            Try

                If ExistAlternativeControl(sDruckername, iNum) Then

                    oAlternateCtrl = ReadAlternativeControlDefinition(iNum)
                End If

            Catch ex As Exception

                '' Beim Lesen ist nix systemschädigendes
                '' => nur eine Rückgabe ohne Werte!

            End Try
            ' SaveExtendedPrinterSettings uses the Nothing names of this default value to detect
            ' that a new definition must be created.
            Return oAlternateCtrl

        End Function

        ''' <summary>
        ''' Alternative Steuerung einlesen
        ''' </summary>
        ''' <param name="iDefinition">laufende Drucker-Nr.</param>
        ''' <returns>AltCtrlDef</returns>
        ''' <remarks>laufende Printer-GlobalNR</remarks>
        Private Shared Function ReadAlternativeControlDefinition(iDefinition As Integer) As APIPrinter.AltCtrlDef

            ' Returned even after a read error, so it may hold a header with only some of its
            ' records.
            Dim oAlternateCtrl As New APIPrinter.AltCtrlDef
            Dim sFilepath As String
            Dim fsPRN As FileStream = Nothing
            Dim brPRN As BinaryReader = Nothing
            Dim iTrayCnt As Integer = 0
            Dim iDevSize As Integer
            Dim iDevExtra As Integer
            Dim CtrlDef As New APIPrinter.CtrlDefinition
            ' Only used for its type and size; each record gets its own structure from
            ' BuildStructure.
            Dim Dev As New APIPrinter.DEVMODE

            Try
                '' bis 999 Drucker möglich (also dreistellig)
                sFilepath = RARuntime.Instance.RAPlatz.sPoolPath & Path.DirectorySeparatorChar &
                            "Benutzer" & Path.DirectorySeparatorChar &
                            "Prn" & iDefinition.ToString("000") & ".inf"

                ' A missing PrnNNN.inf is not an error and yields the empty definition.
                If File.Exists(sFilepath) Then


                    ' Read-only access with FileShare.ReadWrite lets the file be read while other
                    ' processes hold it open for writing.
                    fsPRN = New FileStream(sFilepath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite, 8)
                    brPRN = New BinaryReader(fsPRN)

                    ' File header: three Int32 values, then fixed 200-, 200- and 16-character
                    ' fields, the record count and one unused Int32;
                    ' SaveAlternativeControlDefinition writes the same order.
                    oAlternateCtrl.iVersion = brPRN.ReadInt32
                    oAlternateCtrl.iSatzlaenge = brPRN.ReadInt32
                    oAlternateCtrl.iHeader = brPRN.ReadInt32
                    oAlternateCtrl.cPrinterName = New String(brPRN.ReadChars(200))
                    ' Null padding from Extend is turned into spaces and trimmed, so a name padded
                    ' to 200 characters comes back at its real length.
                    oAlternateCtrl.cPrinterName = oAlternateCtrl.cPrinterName.Replace(vbNullChar, Space(1)).Trim
                    oAlternateCtrl.cDriverName = New String(brPRN.ReadChars(200))
                    oAlternateCtrl.cDriverName = oAlternateCtrl.cDriverName.Replace(vbNullChar, Space(1)).Trim
                    oAlternateCtrl.cFileName = New String(brPRN.ReadChars(16))
                    oAlternateCtrl.cFileName = oAlternateCtrl.cFileName.Replace(vbNullChar, Space(1)).Trim
                    ' The record count drives the loop; a file shorter than the count ends in an
                    ' EndOfStreamException, which is swallowed and leaves the records read so far.
                    oAlternateCtrl.iAnzSaetze = brPRN.ReadInt32
                    ' Skips the Int32 that the writer always stores as 0.
                    brPRN.ReadInt32()

                    Do While iTrayCnt < oAlternateCtrl.iAnzSaetze

                        ' Each record starts with a 100-character tray name, two Int32 values and
                        ' one unused Int32.
                        CtrlDef.cTrayName = New String(brPRN.ReadChars(100))
                        CtrlDef.cTrayName = CtrlDef.cTrayName.Replace(vbNullChar, Space(1)).Trim
                        ' The flag and tray number are kept as IntPtr in CtrlDefinition but stored
                        ' in the file as Int32.
                        CtrlDef.iFlag = New IntPtr(brPRN.ReadInt32)
                        CtrlDef.iTrayNr = New IntPtr(brPRN.ReadInt32)
                        brPRN.ReadInt32()

                        ' The public DEVMODE block in the file is exactly the marshaled size of
                        ' the managed structure, so reader and writer must use the same DEVMODE
                        ' layout.
                        iDevSize = Marshal.SizeOf(Of APIPrinter.DEVMODE)(Dev)
                        Dev = CType(BuildStructure(brPRN.ReadBytes(iDevSize), Dev.GetType()), APIPrinter.DEVMODE)

                        CtrlDef.DEVMODE = Dev

                        ' dmDriverExtra from the stored header tells how many driver-private bytes
                        ' follow the public block.
                        iDevExtra = Dev.dmDriverExtra

                        If iDevExtra > 0 Then
                            ReDim Preserve CtrlDef.dmExtraData(iDevExtra - 1)
                            CtrlDef.dmExtraData = brPRN.ReadBytes(iDevExtra)
                        End If

                        ' Grows the array by one per record; CtrlDef is a structure, so the
                        ' assignment stores a copy of its current fields.
                        ReDim Preserve oAlternateCtrl.t_TrayU(iTrayCnt)
                        oAlternateCtrl.t_TrayU(iTrayCnt) = CtrlDef

                        iTrayCnt += 1

                    Loop

                End If

            Catch ex As Exception

            End Try

            ' Cleanup runs after the Try, so the file is closed both after a complete read and
            ' after an exception.
            If Not brPRN Is Nothing Then
                brPRN.Close()
            End If
            If Not fsPRN Is Nothing Then
                ' Closing the reader already closes the stream; the extra Close and Dispose calls
                ' on the stream do nothing further.
                fsPRN.Close()
                fsPRN.Dispose()
            End If

            Return oAlternateCtrl

        End Function

        ''' <summary>
        ''' Turns raw bytes into a structure of MyType; the caller passes exactly the marshaled size
        ''' so the read stays within the array.
        ''' </summary>
        Private Shared Function BuildStructure(Buff() As Byte, MyType As Type) As Object

            Dim gc As GCHandle
            Dim oResult As Object = Nothing

            Try
                ' Pinning keeps the garbage collector from moving the array while its address is
                ' used for PtrToStructure.
                gc = GCHandle.Alloc(Buff, GCHandleType.Pinned)
                oResult = Marshal.PtrToStructure(gc.AddrOfPinnedObject, MyType)
                gc.Free()
            Catch ex As Exception
                ' The handle is freed on the error path too; an unpinned array would otherwise
                ' stay fixed in memory.
                If gc.IsAllocated Then
                    gc.Free()
                End If
            End Try

            ' Nothing on failure, which the caller's CType turns into an all-zero DEVMODE.
            Return oResult

        End Function

        ''' <summary>
        ''' The inverse of BuildStructure: marshals a structure into a temporary unmanaged block and
        ''' copies it into a managed byte array.
        ''' </summary>
        Private Shared Function BuildArray(ByVal oObj As Object) As Byte()

            Dim ptr As IntPtr
            Dim oByteArray As Byte() = Nothing

            If Not oObj Is Nothing Then

                ' The size is the marshaled size, e.g. the fixed-length ANSI name fields of
                ' DEVMODE count with their full declared length, not their text length.
                ptr = Marshal.AllocHGlobal(Marshal.SizeOf(oObj))
                ReDim oByteArray(Marshal.SizeOf(oObj) - 1)
                ' fDeleteOld is False because the block is freshly allocated and holds no earlier
                ' structure.
                Marshal.StructureToPtr(oObj, ptr, False)
                Marshal.Copy(ptr, oByteArray, 0, oByteArray.Length)
                Marshal.FreeHGlobal(ptr)

            End If

            ' Nothing for a Nothing argument; callers pass DEVMODE values, which are never Nothing
            ' once boxed.
            Return oByteArray

        End Function

        ''' <summary>
        ''' Prüft die Existenz einer alternativen Druckersteuerung
        ''' </summary>
        ''' <param name="sDruckername">Druckername</param>
        ''' <param name="iNumber">laufende Druckernummer</param>
        ''' <returns>True, wenn der Drucker in Printer.inf eingetragen ist</returns>
        ''' <remarks>Zugriff auf Printer.inf</remarks>
        Private Shared Function ExistAlternativeControl(ByVal sDruckername As String,
                                                        ByRef iNumber As Integer) As Boolean

            Dim sFilepath As String
            Dim sArray As String()
            Dim sText As String
            Dim bStatus As Boolean = False

            ' Set before any check so that every False result also leaves -1 in the ByRef
            ' argument.
            iNumber = -1

            Try

                If Not String.IsNullOrEmpty(sDruckername) Then

                    ' Printer.inf lists one printer name per line; the line number is the NNN in
                    ' the matching PrnNNN.inf.
                    sFilepath = RARuntime.Instance.RAPlatz.sPoolPath & Path.DirectorySeparatorChar &
                                "Benutzer" & Path.DirectorySeparatorChar &
                                "Printer.inf"

                    If File.Exists(sFilepath) Then

                        '' Achtung LATIN1 ! (schwierig für UNIX (besonderer Zeichensatz)! 
                        sArray = File.ReadAllLines(sFilepath, System.Text.Encoding.GetEncoding(28591))

                        ' The first line that contains the name, ignoring case, wins; the match is
                        ' by substring, so the name "Desk" also matches a line "Desk 2".
                        For Each sText In sArray
                            If sText.ToLower.Contains(sDruckername.ToLower) Then

                                ' IndexOf returns the first line equal to the matched text, so
                                ' identical earlier lines give the lower index.
                                iNumber = Array.IndexOf(Of String)(sArray, sText)
                                bStatus = True

                                Exit For

                            End If
                        Next

                    End If


                End If

            Catch ex As Exception

                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                    oXPTrace.Monitor("ExistAlternativeControl",
                                     "Fehler",
                                     ex.Message)
                End If

            End Try

            Return bStatus

        End Function

        ''' <summary>
        ''' Überprüfung ob alternative Druckersteuerungen definiert sind
        ''' </summary>
        ''' <returns>True/False</returns>
        Public Shared Function IsDefinedAlternatePrinterControl() As Boolean

            ' True as soon as any pool folder has a Printer.inf with at least one existing
            ' PrnNNN.inf.
            Dim bStatus As Boolean = False
            Dim iNum As Integer = 0
            Dim sError As String

            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameter) Then
                oXPTrace.Monitor("IsDefinedAlternatePrinterControl")
            End If

            Try


                ' Pool.txt names the pool folders that are checked; it is read as code page 437.
                Dim salPool As String = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "Standard" & Path.DirectorySeparatorChar & "Pool.txt")

                If File.Exists(salPool) Then
                    Dim strInfPrinter As String
                    ' Only the text after the last space of each line is used as a folder prefix.
                    For Each sLine In File.ReadAllLines(salPool, System.Text.Encoding.GetEncoding(437))
                        If sLine.Trim.Length > 0 Then
                            ' A non-blank line without any space makes Substring(-1) throw, which
                            ' ends the whole scan with the current result.
                            sError = sLine.Substring(sLine.LastIndexOf(" "c)).Trim
                        Else
                            ' A blank line gives an empty prefix, so sDatPath\Benutzer\Printer.inf
                            ' itself is checked.
                            sError = String.Empty
                        End If
                        ' The prefix is put directly in front of "Benutzer", so it must end with a
                        ' directory separator to name a subfolder, e.g. "P01\" gives
                        ' sDatPath\P01\Benutzer\Printer.inf.
                        strInfPrinter = Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, sError & "Benutzer" & Path.DirectorySeparatorChar & "Printer.inf")
                        If File.Exists(strInfPrinter) Then
                            ' Only the line count of Printer.inf is used: indices 0 to count-1 are
                            ' tried as Prn000.inf, Prn001.inf and so on.
                            For iNum = 0 To File.ReadAllLines(strInfPrinter).Length - 1
                                If File.Exists(Path.Combine(Path.GetDirectoryName(strInfPrinter), "Prn" & iNum.ToString("000") & ".inf")) Then
                                    bStatus = True
                                    Exit For
                                End If
                            Next
                            ' Leaves the outer loop as soon as one pool folder has a definition.
                            If bStatus Then Exit For
                        End If
                    Next
                End If

            Catch ex As Exception
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameter) Then
                    oXPTrace.Monitor("IsDefinedAlternatePrinterControl",
                                     "Fehler",
                                     ex.Message)
                End If

            End Try

            If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiParameterResult) Then
                oXPTrace.Monitor("IsDefinedAlternatePrinterControl",
                                 "Result: " & bStatus.ToString())
            End If


            Return bStatus

        End Function

        ''' <summary>
        '''  Setzten des Devmode des Druckers (DEVMODE Struktur)
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <param name="oExtDEVMODE">erweiterter Devmode (inkl. Treiberdaten)</param>
        ''' <returns>True bei Erfolg</returns>
        Public Shared Function RestorePrinterSettings(sPrinterName As String, oExtDEVMODE As Byte()) As Boolean

            ' Accepts the same full layout that GetPrinterDEVMODESettings returns and
            ' oOldExtDevMode holds: public DEVMODE followed by the driver bytes.
            Dim bSuccess As Boolean = False

            Dim oAPIPrinter As New APIPrinter

            Try
                ' The byte-array overload applies the buffer with SetPrinter level 2 and returns
                ' False on failure; anything thrown outside it is swallowed here as False as well.
                bSuccess = oAPIPrinter.ChangePrinterSetting(sPrinterName, oExtDEVMODE)
            Catch ex As Exception

            End Try

            Return bSuccess

        End Function

        ''' <summary>
        ''' Setzten eines vorhandenen Druckers als Standard-Drucker
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <returns>True bei Erfolg</returns>
        Public Shared Function SetDefaultPrinter(ByVal sPrinterName As String) As Boolean

            Dim bsuccess As Boolean = False

            Try

                Dim oAPIPrinter As New APIPrinter

                ' SetPrinterAsDefault throws Win32Exception on failure, which is caught here and
                ' reported as False.
                bsuccess = oAPIPrinter.SetPrinterAsDefault(sPrinterName)

            Catch ex As Exception

            End Try

            Return bsuccess

        End Function

        ''' <summary>
        ''' erweiterte Einstellungen speichern
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <param name="sTrayName">Schachtname</param>
        ''' <returns>True bei Erfolg</returns>
        Public Shared Function SaveExtendedPrinterSettings(sPrinterName As String,
                                                           sTrayName As String) As Boolean

            ' The instance must stay the same between reading the DEVMODE and copying from its
            ' DevModeBuffer below.
            Dim oAPIPrinter As New APIPrinter
            Dim oDefinition As APIPrinter.AltCtrlDef
            Dim bSuccess As Boolean = False
            Dim iTrayIndex As Integer
            Dim dm As APIPrinter.DEVMODE
            Dim oNewTray As APIPrinter.CtrlDefinition
            Dim iNummer As Integer

            ' Only Nothing is rejected; an empty name passes and usually ends with False further
            ' down.
            If Not sPrinterName Is Nothing Then

                '' Lesen der Definition (Kopfdatensatz auch hier einlesen)
                oDefinition = ReadAlternativePrinterControl(sPrinterName)

                '' Prüfen, ob der Sacht schon als alternativ definiert ist
                iTrayIndex = CheckAlternateTrayDefinition(oDefinition, sTrayName)

                ''DEVMODE Struktur 
                dm = oAPIPrinter.GetAPIPrinterSettings(sPrinterName)

                ' A Nothing driver name means no definition existed yet, so the header is filled
                ' from WMI and the printer name.
                If oDefinition.cDriverName Is Nothing Then
                    oDefinition.cDriverName = GetPrinterDriverName(sPrinterName)
                End If

                If oDefinition.cPrinterName Is Nothing Then
                    oDefinition.cPrinterName = sPrinterName
                End If

                ' An existing tray with the same name (case-insensitive) is updated in place
                ' instead of being added again.
                If iTrayIndex >= 0 Then

                    ' DEVMODE header fields must be valid here: dmDriverExtra 0 makes the array
                    ' empty, and a failed read (all-zero DEVMODE) copies nothing.
                    ReDim oDefinition.t_TrayU(iTrayIndex).dmExtraData(dm.dmDriverExtra - 1)

                    ' The driver bytes start right after the public part in DevModeBuffer, e.g.
                    ' dmSize 220 and dmDriverExtra 500 copy buffer bytes 220 to 719.
                    Array.Copy(oAPIPrinter.DevModeBuffer, dm.dmSize, oDefinition.t_TrayU(iTrayIndex).dmExtraData, 0, dm.dmDriverExtra)

                    ' For an existing entry only the driver bytes are refreshed; its stored
                    ' DEVMODE header stays as saved earlier.
                    oNewTray = oDefinition.t_TrayU(iTrayIndex)

                Else

                    ' A new record takes the printer's current DEVMODE header and driver bytes
                    ' under the given tray name.
                    oNewTray = New APIPrinter.CtrlDefinition
                    oNewTray.cTrayName = sTrayName
                    oNewTray.DEVMODE = dm

                    ReDim oNewTray.dmExtraData(dm.dmDriverExtra - 1)
                    Array.Copy(oAPIPrinter.DevModeBuffer, dm.dmSize, oNewTray.dmExtraData, 0, dm.dmDriverExtra)

                    Dim iLastIndex As Integer

                    ' A definition without trays starts with one element; otherwise the array
                    ' grows by one.
                    If oDefinition.t_TrayU Is Nothing Then
                        iLastIndex = 0
                    Else
                        iLastIndex = oDefinition.t_TrayU.Length
                    End If

                    ReDim Preserve oDefinition.t_TrayU(iLastIndex)

                    ' The new record becomes the last one, so its alternative ID in
                    ' GetAvailableTrays is -(last index + 1001).
                    oDefinition.t_TrayU(oDefinition.t_TrayU.Length - 1) = oNewTray

                    ' The record length is the DEVMODE size plus driver bytes plus 112, e.g.
                    ' dmSize 220 and dmDriverExtra 500 give 832.
                    oDefinition.iSatzlaenge = dm.dmSize + dm.dmDriverExtra + 112
                    ' iAnzSaetze is increased for the in-memory header, but the file writer counts
                    ' t_TrayU.Length instead.
                    oDefinition.iAnzSaetze += 1

                    iTrayIndex = 0

                End If

                oNewTray.iFlag = IntPtr.Zero
                oNewTray.iTrayNr = New IntPtr(iTrayIndex)

                ' Looks up the Printer.inf line again; the ByRef argument becomes -1 when the
                ' printer is not registered.
                ExistAlternativeControl(sPrinterName, iNummer)

                If iNummer < 0 Then

                    ' Registers the printer and creates an empty PrnNNN.inf, which
                    ' SaveAlternativeControlDefinition requires to exist.
                    iNummer = CreateAlternativePrinterConfig(sPrinterName)

                End If

                ' -1 from CreateAlternativePrinterConfig means registration failed, and nothing is
                ' written.
                If iNummer >= 0 Then

                    bSuccess = SaveAlternativeControlDefinition(iNummer, oDefinition)

                End If
            End If

            oAPIPrinter = Nothing

            Return bSuccess

        End Function

        ''' <summary>
        '''  Speichern der alternativen Schachtdefinitionen (persistente PrnNNN.inf Dateien)
        ''' </summary>
        ''' <param name="iPrnNr">laufende Drucker-Nr.</param>
        ''' <param name="oPrnCtrl">Schachtdefinitionen</param>
        ''' <returns>True bei Erfolg</returns>
        ''' <remarks>Naming Konvention PrnNNN.inf (NNN = laufende Drucker Nr.) </remarks>
        Private Shared Function SaveAlternativeControlDefinition(iPrnNr As Integer, oPrnCtrl As APIPrinter.AltCtrlDef) As Boolean

            ' False unless the file already exists, there is at least one tray and the whole write
            ' completes.
            Dim bSuccess As Boolean = False
            Dim sFilepath As String
            Dim fsPRN As FileStream = Nothing
            Dim brPRN As BinaryWriter = Nothing
            Dim oDevmode() As Byte

            Try

                ' Same naming rule as the reader: three digits, zero-padded, so 7 becomes
                ' Prn007.inf.
                sFilepath = RARuntime.Instance.RAPlatz.sPoolPath & Path.DirectorySeparatorChar &
                            "Benutzer" & Path.DirectorySeparatorChar &
                            "Prn" & iPrnNr.ToString("000") & ".inf"

                ' Only affects the in-memory value; the file name field written below is always
                ' taken from the path.
                If oPrnCtrl.cFileName Is Nothing Then
                    oPrnCtrl.cFileName = Path.GetFileName(sFilepath)
                End If

                ' A missing file is not created here; CreateAlternativePrinterConfig creates it
                ' beforehand.
                If File.Exists(sFilepath) Then

                    If Not oPrnCtrl.t_TrayU Is Nothing Then

                        ' Writing starts at offset 0 without truncating the file, and
                        ' FileShare.None keeps other writers out while it is open.
                        fsPRN = New FileStream(sFilepath, FileMode.Open, FileAccess.Write, FileShare.None)
                        brPRN = New BinaryWriter(fsPRN)

                        ' The Long header values are written as Int32, matching the Int32 reads in
                        ' ReadAlternativeControlDefinition.
                        brPRN.Write(Convert.ToInt32(oPrnCtrl.iVersion))
                        brPRN.Write(Convert.ToInt32(oPrnCtrl.iSatzlaenge))
                        brPRN.Write(Convert.ToInt32(oPrnCtrl.iHeader))

                        ' Extend pads or cuts each name to its fixed field width, and Latin-1
                        ' stores one byte per character, so each field takes exactly that many
                        ' bytes.
                        brPRN.Write(System.Text.Encoding.GetEncoding(28591).GetBytes(Extend(oPrnCtrl.cPrinterName, 200)))
                        brPRN.Write(System.Text.Encoding.GetEncoding(28591).GetBytes(Extend(oPrnCtrl.cDriverName, 200)))
                        brPRN.Write(System.Text.Encoding.GetEncoding(28591).GetBytes(Extend(Path.GetFileName(sFilepath), 16)))
                        ' The record count written is the number of trays in the array.
                        brPRN.Write(Convert.ToInt32(oPrnCtrl.t_TrayU.Length))

                        ' Placeholder that the reader skips.
                        brPRN.Write(Convert.ToInt32(0))

                        ' One buffer sized from the first record is reused for every record, so
                        ' all records are assumed to share the first record's dmSize and
                        ' dmDriverExtra.
                        Dim oTrayWrite As Byte() = New Byte(oPrnCtrl.t_TrayU(0).DEVMODE.dmDriverExtra + oPrnCtrl.t_TrayU(0).DEVMODE.dmSize - 1) {}


                        For Each oPrnTray As APIPrinter.CtrlDefinition In oPrnCtrl.t_TrayU

                            ' Each record repeats the reader's layout: 100-byte name, flag, tray
                            ' number and a zero Int32.
                            brPRN.Write(System.Text.Encoding.GetEncoding(28591).GetBytes(Extend(oPrnTray.cTrayName, 100)))
                            brPRN.Write(Convert.ToInt32(oPrnTray.iFlag.ToInt32))
                            brPRN.Write(Convert.ToInt32(oPrnTray.iTrayNr.ToInt32))

                            brPRN.Write(Convert.ToInt32(0))

                            ' BuildArray yields the marshaled DEVMODE; the reader expects exactly
                            ' that many bytes before the driver bytes, so the layouts agree only
                            ' when dmSize equals the marshaled size.
                            oDevmode = BuildArray(oPrnTray.DEVMODE)
                            Array.Copy(oDevmode, oTrayWrite, oDevmode.Length)

                            ' The driver bytes are placed at offset dmSize, right after the public
                            ' part.
                            Array.Copy(oPrnTray.dmExtraData, 0, oTrayWrite, oPrnTray.DEVMODE.dmSize, oPrnTray.dmExtraData.Length)

                            brPRN.Write(oTrayWrite)

                            ' Clears the shared buffer so a shorter record cannot carry bytes from
                            ' the previous one.
                            Array.Clear(oTrayWrite, 0, oTrayWrite.Length)

                        Next

                        bSuccess = True

                    End If

                End If

            Catch ex As Exception

            End Try

            ' Closing runs after the Try, so the file is released after success and after a
            ' swallowed exception alike.
            If Not brPRN Is Nothing Then
                brPRN.Close()
            End If

            If Not fsPRN Is Nothing Then
                fsPRN.Close()
                fsPRN.Dispose()
            End If


            Return bSuccess

        End Function

        ''' <summary>
        ''' Erweitern eines strings auf eine bestimmte Länge
        ''' </summary>
        ''' <param name="sInput">Eingabestring</param>
        ''' <param name="iLen">gewünschte Länge</param>
        ''' <returns>erweiterter String</returns>
        Private Shared Function Extend(sInput As String, iLen As Integer) As String

            ' Pads with NUL characters up to iLen, e.g. Extend("Tray", 8) gives "Tray" followed by
            ' four NULs; Len(Nothing) is 0, so a Nothing input becomes iLen NULs.
            If iLen > Len(sInput) Then
                Return sInput & StrDup(iLen - Len(sInput), Chr(0))
            Else
                ' Longer input is cut, e.g. a 120-character tray name keeps only its first 100
                ' characters.
                Return sInput.Substring(0, iLen)
            End If

        End Function

        ''' <summary>
        ''' Anlage einer neuen Definition
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <returns>Eindeutiger Index innerhalb der Druckerdefinitionen</returns>
        Private Shared Function CreateAlternativePrinterConfig(ByVal sPrinterName As String) As Integer

            ' Returns the new Printer.inf line index, or -1 on any failure.
            Dim sFilepath As String
            Dim sPrinters As String()
            Dim fsPRN As FileStream = Nothing
            Dim iLastIndex As Integer = -1

            Try

                sFilepath = RARuntime.Instance.RAPlatz.sPoolPath & Path.DirectorySeparatorChar &
                            "Benutzer" & Path.DirectorySeparatorChar &
                            "Printer.inf"

                ' An empty Printer.inf is created first so that the read below always has a file.
                If Not File.Exists(sFilepath) Then

                    fsPRN = File.Create(sFilepath)

                    If fsPRN IsNot Nothing Then
                        fsPRN.Close()
                        fsPRN.Dispose()
                    End If

                End If

                ' Latin-1 is used for reading and writing so that each byte round-trips as one
                ' character.
                sPrinters = File.ReadAllLines(sFilepath, System.Text.Encoding.GetEncoding(28591))

                ' Appends one line holding the name padded with NULs to 98 characters.
                ReDim Preserve sPrinters(sPrinters.Length)
                sPrinters(sPrinters.Length - 1) = Extend(sPrinterName, 98)

                File.WriteAllLines(sFilepath, sPrinters, System.Text.Encoding.GetEncoding(28591))

                ' IndexOf finds the first identical line, so an earlier line with the same padded
                ' name returns that older index instead of the new one.
                iLastIndex = Array.IndexOf(sPrinters, Extend(sPrinterName, 98))

                If iLastIndex >= 0 Then

                    sFilepath = RARuntime.Instance.RAPlatz.sPoolPath & Path.DirectorySeparatorChar &
                                "Benutzer" & Path.DirectorySeparatorChar &
                                "Prn" & iLastIndex.ToString("000") & ".inf"

                    ' File.Create produces an empty PrnNNN.inf, replacing an existing file with
                    ' the same number.
                    fsPRN = File.Create(sFilepath)

                    If fsPRN IsNot Nothing Then
                        fsPRN.Close()
                        fsPRN.Dispose()
                    End If

                    Return iLastIndex
                Else
                    Return -1
                End If

            Catch ex As Exception

                Return -1

            End Try

        End Function

        ''' <summary>
        ''' Prüft ob der zu speichernde Schacht bereits als alternativer schacht im Pool
        '''  existiert.
        ''' </summary>
        ''' <param name="oPrnCtrl">zu prüfende Drucker-Steuerung</param>
        ''' <param name="sTrayName">Name der Schachtes</param>
        ''' <returns>
        ''' zu überschreibender Index der Schachtdefinition <para/>
        ''' -1  - noch nicht als alternative Definition vorhanden <para/>
        ''' größer/gleich 0 - als alternative Schachtdefinition vorhanden
        ''' </returns>
        Private Shared Function CheckAlternateTrayDefinition(oPrnCtrl As APIPrinter.AltCtrlDef,
                                                             sTrayName As String) As Integer

            ' -1 when the definition has no trays or no tray name matches.
            Dim iIndex As Integer = -1
            Dim iCount As Integer = 0


            If Not oPrnCtrl.t_TrayU Is Nothing Then

                For Each oDefinition As APIPrinter.CtrlDefinition In oPrnCtrl.t_TrayU

                    ' Case-insensitive comparison, e.g. "lower" matches a stored "Lower" at index
                    ' 1 of ["Upper", "Lower"].
                    If oDefinition.cTrayName.ToLower = sTrayName.ToLower Then
                        iIndex = iCount
                        Exit For
                    End If

                    iCount += 1

                Next
            End If

            Return iIndex

        End Function

        ''' <summary>
        ''' Liefert den Driver-Namen des Druckers
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <returns>Driver-Name oder Nothing</returns>
        Public Shared Function GetPrinterDriverName(sPrinterName As String) As String

            ' Nothing when the name is Nothing, nothing matches, or the WMI query fails.
            Dim sDriverName As String = Nothing
            Dim sQuery As String
            Dim oQuery As ManagementObjectSearcher = Nothing
            Dim oResults As ManagementObjectCollection = Nothing
            Dim oPrinter As ManagementObject = Nothing
            Dim oProperty As PropertyData = Nothing

            If Not sPrinterName Is Nothing Then

                Try

                    ' Doubles backslashes and escapes single quotes so the name fits inside a
                    ' quoted WQL string literal.
                    Dim sWqlName As String = sPrinterName.Replace("\", "\\").Replace("'", "\'")
                    ' The leading % makes LIKE match every printer name that ends with the given
                    ' text, e.g. "Desk" also matches a network name such as "\\server\Desk".
                    sQuery = String.Format("SELECT * FROM Win32_Printer WHERE Name LIKE '%{0}'", sWqlName)
                    oQuery = New ManagementObjectSearcher(sQuery)
                    oResults = oQuery.Get

                    ' Every matching printer overwrites the result, so with several matches the
                    ' last one's driver name is returned.
                    For Each oPrinter In oResults
                        For Each oProperty In oPrinter.Properties
                            If oProperty.Name.ToLower = "drivername" Then
                                sDriverName = oProperty.Value.ToString
                            End If
                        Next
                    Next

                Catch ex As Exception

                End Try

            End If

            ' The loop variable holds only the last enumerated object, so only that one is
            ' disposed here.
            If Not oPrinter Is Nothing Then
                oPrinter.Dispose()
            End If
            If Not oResults Is Nothing Then
                oResults.Dispose()
            End If
            If Not oQuery Is Nothing Then
                oQuery.Dispose()
            End If

            Return sDriverName

        End Function

#End Region

        'Drucker sauber initialisieren

        Public Shared Function ResetPrinter(sPrinterName As String) As Integer
            ' The result is always 0, whether or not the printer could be opened or reset.
            Dim iResult As Integer
            Dim PrinterInit As APIPrinter.PRINTER_DEFAULTS
            Dim hPrinter As IntPtr
            PrinterInit = New APIPrinter.PRINTER_DEFAULTS
            PrinterInit.pDatatype = IntPtr.Zero
            PrinterInit.pDevMode = IntPtr.Zero
            ' PRINTER_ACCESS_USE is enough to open a printer for ResetPrinter, so no
            ' administrative rights are requested.
            PrinterInit.DesiredAccess = APIPrinter.PRINTER_ACCESS_USE
            ' On failure hPrinter stays zero and the reset is skipped.
            APIPrinter.OpenPrinter(sPrinterName, hPrinter, PrinterInit)
            If hPrinter <> IntPtr.Zero Then
                ' With pDatatype and pDevMode both zero, the printer handle's data type and
                ' DEVMODE defaults are reset.
                APIPrinter.ResetPrinter(hPrinter, PrinterInit)
                APIPrinter.ClosePrinter(hPrinter)
            End If
            iResult = 0
            Return iResult

        End Function

        ''' <summary>
        ''' Methode zum Setzen des Druckers auf Landscape oder Portrait
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <param name="Flag">Landscape oder Portrait</param>
        ''' <returns>True, wenn alles ok ist</returns>
        Public Shared Function SetPrinterLandscapeMode(ByVal sPrinterName As String,
                                                       ByVal Flag As PRNORIENTATION) _
            As Boolean

            ' False on any failure, including the duplex check inside ChangePrinterSetting.
            Dim bSuccess As Boolean = False

            Dim oAPIPrinter As New APIPrinter
            Dim dm As APIPrinter.DEVMODE

            Try

                ' Reading first keeps source, paper size and duplex at the driver's current
                ' values, because the DEVMODE overload writes those back too.
                dm = oAPIPrinter.GetAPIPrinterSettings(sPrinterName)
                ' Flag is a Short enum, so 1 or 2 go into dmOrientation directly.
                dm.dmOrientation = Flag

                ' The DEVMODE overload refuses a dmDuplex outside 1 to 3, so a driver that reports
                ' 0 there makes this return False.
                bSuccess = oAPIPrinter.ChangePrinterSetting(sPrinterName, dm)


            Catch ex As Exception


            End Try

            Return bSuccess

        End Function

        ''' <summary>
        '''  Methode zum Abrufen der aktuellen Einstellung des Druckers auf Landscape oder Portrait
        ''' </summary>
        ''' <param name="sPrinterName">Druckername</param>
        ''' <returns>aktuelles Zeichen für Landscape oder Portrait</returns>
        Public Shared Function GetPrinterLandscapeMode(ByVal sPrinterName As String) As PRNORIENTATION

            ' Assigning the function name sets the return value, so 0 (DMORIENT_UNKNOWN) is
            ' returned if nothing below replaces it.
            GetPrinterLandscapeMode = 0 'noch nicht zugewiesen

            Dim oAPIPrinter As New APIPrinter
            Dim dm As APIPrinter.DEVMODE

            Try

                dm = oAPIPrinter.GetAPIPrinterSettings(sPrinterName)
                ' A failed read inside APIPrinter returns an all-zero DEVMODE, which also gives
                ' DMORIENT_UNKNOWN; 1 and 2 map to portrait and landscape.
                GetPrinterLandscapeMode = dm.dmOrientation


            Catch ex As Exception

            End Try

            Return GetPrinterLandscapeMode

        End Function

        ''' <summary>Prüfen ob Windows ein valides Druckerobjekt hat</summary>
        ''' <returns>True oder False</returns>
        Public Shared Function IsDefaultPrinterValid() As Boolean

            'Lese Windows aktuelles Druckerobjekt
            Dim oPrintDocument As New PrintDocument()


            'Versuche die Druckereinstellung zu laden 
            ' -> Abhängig von Exception Return true/false
            Try
                ' Reading Bounds makes PrinterSettings query the default printer, which raises
                ' InvalidPrinterException when there is none; other exception types are not caught
                ' here.
                Dim oReadDefaultPrinter = oPrintDocument.PrinterSettings.DefaultPageSettings.Bounds
                Return True
            Catch ex As InvalidPrinterException
                '' Fehler -> kein Standard Drucker
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Holds the printer handle, unmanaged buffers and the last DEVMODE as fields, so each
        ''' instance carries one read-and-write sequence at a time:
        ''' GetAPIPrinterSettings(bClosePrinter False) leaves them open for ChangePrinterSetting,
        ''' which closes and frees them.
        ''' </summary>
        Friend Class APIPrinter
            Private Const CCDEVICENAME As Short = 32
            Private Const CCFORMNAME As Short = 32
            Private Const DM_DUPLEX As Integer = 4096
            ''' <summary>
            ''' DM_IN_BUFFER and DM_OUT_BUFFER are the DocumentProperties mode flags for reading
            ''' from and writing to the DEVMODE buffers.
            ''' </summary>
            Private Const DM_IN_BUFFER As Integer = 8
            Private Const DM_OUT_BUFFER As Integer = 2
            Private Const PRINTER_ACCESS_ADMINISTER As Integer = 4
            Friend Const PRINTER_ACCESS_USE As Integer = 8
            Private Const STANDARD_RIGHTS_REQUIRED As Integer = &HF0000
            ''' <summary>
            ''' The combined right requests full printer access, which OpenPrinter may refuse for
            ''' users without rights to change printer settings.
            ''' </summary>
            Private Const PRINTER_ALL_ACCESS As Integer = STANDARD_RIGHTS_REQUIRED Or PRINTER_ACCESS_ADMINISTER Or PRINTER_ACCESS_USE

            ''' <summary>
            ''' The open handle is stored here between the read and the SetPrinter call; every path
            ''' that closes it resets it to zero.
            ''' </summary>
            Private hPrinter As IntPtr = New IntPtr
            Private PrinterValues As PRINTER_DEFAULTS = New PRINTER_DEFAULTS
            ''' <summary>
            ''' Last PRINTER_INFO_2 read; its pDevMode is replaced before it is written back with
            ''' SetPrinter.
            ''' </summary>
            Private pinfo As PRINTER_INFO_2 = New PRINTER_INFO_2

            ''' <summary>
            ''' Managed copy of the public DEVMODE from the last read, returned by
            ''' GetAPIPrinterSettings.
            ''' </summary>
            Private dm As DEVMODE
            ''' <summary>
            ''' ptrDM holds a CoTaskMem DEVMODE and ptrPrinterInfo the HGlobal GetPrinter buffer;
            ''' FreeMemory releases both.
            ''' </summary>
            Private ptrDM, ptrPrinterInfo As IntPtr
            Private sizeOfDevMode As Integer = 0
            Private lastError As Integer
            ''' <summary>
            ''' Receives the buffer size the first GetPrinter call reports.
            ''' </summary>
            Private nBytedNeedes As UInt32
            ''' <summary>
            ''' Holds the last API result as 1 or 0; the ChangePrinterSetting overloads convert it
            ''' into their Boolean result.
            ''' </summary>
            Private nRet As Long
            Private intError As Integer
            Private nJunk As UInt32
            ''' <summary>
            ''' HGlobal block with the full DEVMODE from DocumentProperties; the DEVMODE overload of
            ''' ChangePrinterSetting writes its changes into it.
            ''' </summary>
            Private yDevModeData As IntPtr
            Private iHandle As IntPtr = IntPtr.Zero

#Region "Structures and API declarations"

            ''' <summary>
            ''' Passed to OpenPrinter; zero pointers keep the printer's own data type and DEVMODE,
            ''' and DesiredAccess selects the rights.
            ''' </summary>
            Friend Structure PRINTER_DEFAULTS
                Dim pDatatype As IntPtr
                Dim pDevMode As IntPtr
                Dim DesiredAccess As UInt32
            End Structure

            ''' <summary>
            ''' ANSI string fields match the "A" entry points declared below; pDevMode is the
            ''' pointer SetPrinter level 2 applies.
            ''' </summary>
            <StructLayout(LayoutKind.Sequential)>
            Friend Structure PRINTER_INFO_2

                <MarshalAs(UnmanagedType.LPStr)> Public pServerName As String

                <MarshalAs(UnmanagedType.LPStr)> Public pPrinterName As String

                <MarshalAs(UnmanagedType.LPStr)> Public pShareName As String

                <MarshalAs(UnmanagedType.LPStr)> Public pPortName As String

                <MarshalAs(UnmanagedType.LPStr)> Public pDriverName As String

                <MarshalAs(UnmanagedType.LPStr)> Public pComment As String

                <MarshalAs(UnmanagedType.LPStr)> Public pLocation As String

                Public pDevMode As IntPtr

                <MarshalAs(UnmanagedType.LPStr)> Public pSepFile As String

                <MarshalAs(UnmanagedType.LPStr)> Public pPrintProcessor As String

                <MarshalAs(UnmanagedType.LPStr)> Public pDatatype As String

                <MarshalAs(UnmanagedType.LPStr)> Public pParameters As String

                Public pSecurityDescriptor As IntPtr

                Public Attributes As UInteger

                Public Priority As UInteger

                Public DefaultPriority As UInteger

                Public StartTime As UInteger

                Public UntilTime As UInteger

                Public Status As UInteger

                Public cJobs As UInteger

                Public AveragePPM As UInteger
            End Structure

            ''' <summary>
            ''' Level 2 takes a PRINTER_INFO_2; command 0 means the structure itself is written.
            ''' </summary>
            Private Declare Ansi Function SetPrinter Lib "winspool.drv" Alias "SetPrinterA" (ByVal hPrinter As IntPtr, ByVal Level As UInt32, ByVal pPrinter As IntPtr, ByVal command As UInt32) As Boolean

            ''' <summary>
            ''' Called twice in GetAPIPrinterSettings: first with a zero buffer to get dwNeeded,
            ''' then with a buffer of that size.
            ''' </summary>
            Private Declare Ansi Function GetPrinter Lib "winspool.drv" Alias "GetPrinterA" (ByVal hPrinter As IntPtr, ByVal dwLevel As UInt32, ByVal pPrinter As IntPtr, ByVal dwBuf As UInt32, ByRef dwNeeded As UInt32) As Boolean

            Friend Declare Ansi Function OpenPrinter Lib "winspool.drv" Alias "OpenPrinterA" (<MarshalAs(UnmanagedType.LPStr)> ByVal szPrinter As String, ByRef hPrinter As IntPtr, ByRef pd As PRINTER_DEFAULTS) As Boolean

            Friend Declare Ansi Function ClosePrinter Lib "winspool.drv" (ByVal hPrinter As IntPtr) As Boolean

            Private Declare Ansi Function PrinterProperties Lib "winspool.drv" (ByVal hWnd As IntPtr, ByVal hPrinter As IntPtr) As Boolean

            Friend Declare Ansi Function ResetPrinter Lib "winspool.drv" Alias "ResetPrinterA" (ByVal hWnd As IntPtr, ByRef defaults As PRINTER_DEFAULTS) As Boolean

            ''' <summary>
            ''' Reads an entry from the profile's windows section; GetDefaultPrinter uses it for the
            ''' device entry.
            ''' </summary>
            Private Declare Ansi Function GetProfileString Lib "kernel32" Alias "GetProfileStringA" (
                ByVal lpAppName As String,
                ByVal lpKeyName As String,
                ByVal lpDefault As String,
                ByVal lpReturnedString As String,
                ByVal nSize As UInt32) As UInt32

            Private Declare Ansi Function SetDefaultPrinter Lib "winspool.drv" Alias "SetDefaultPrinterA" (ByVal pPrinterName As String) As Boolean

            ''' <summary>
            ''' With fMode 0 and no buffers it returns the size of the full DEVMODE; with an output
            ''' buffer and DM_OUT_BUFFER it fills that buffer.
            ''' </summary>
            Private Declare Ansi Function DocumentPropterties Lib "winspool.drv" Alias "DocumentPropertiesA" (ByVal hwnd As IntPtr, ByVal hPrinter As IntPtr,
                                                        <MarshalAs(UnmanagedType.LPStr)> ByVal pDeviceName As String,
                                                        ByVal pDevModeOutput As IntPtr,
                                                        ByVal Pdevmodeinput As IntPtr,
                                                        ByVal fMode As UInt32) As Integer

#End Region

            ''' <summary>
            ''' ANSI layout with 32-character name fields; it covers only the public part, while the
            ''' driver-private bytes (dmDriverExtra of them) follow it in raw buffers such as
            ''' DevModeBuffer.
            ''' </summary>
            Public Structure DEVMODE
                <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=CCDEVICENAME)> Public dmDeviceName As String
                Public dmSpecVersion As UInt16
                Public dmDriverVersion As UInt16
                ''' <summary>
                ''' dmSize plus dmDriverExtra is the full length of a DEVMODE buffer, and dmSize is
                ''' the offset of the driver bytes.
                ''' </summary>
                Public dmSize As UInt16
                Public dmDriverExtra As UInt16
                Public dmFields As UInt32
                Public dmOrientation As Short
                Public dmPaperSize As Short
                Public dmPaperLength As Short
                Public dmPaperWidth As Short
                Public dmScale As Short
                Public dmCopies As Short
                Public dmDefaultSource As Short
                Public dmPrintQuality As Short
                Public dmColor As Short
                Public dmDuplex As Short
                Public dmYResolution As Short
                Public dmTTOption As Short
                Public dmCollate As Short
                <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=CCFORMNAME)> Public dmFormName As String
                Public dmLogPixels As UInt16
                Public dmBitsPerPel As UInt32
                Public dmPelsWidth As UInt32
                Public dmPelsHeight As UInt32
                Public dmDisplayFlags As UInt32
                Public dmDisplayFrequency As UInt32
                Public dmICMMethod As UInt32
                Public dmICMIntent As UInt32
                Public dmMediaType As UInt32
                Public dmDitherType As UInt32
                Public dmReserved1 As UInt32
                Public dmReserved2 As UInt32
                Public dmPanningWidth As UInt32
                Public dmPanningHeight As UInt32
            End Structure


            ''' <summary>
            ''' Pairs the public DEVMODE with its driver bytes in managed form;
            ''' SetAlternativenSchacht joins the two into one buffer through BuildArray instead of
            ''' marshaling this structure.
            ''' </summary>
            Public Structure ExtDEVMODE
                Public DEVMODE As DEVMODE
                <MarshalAs(UnmanagedType.ByValArray, SizeConst:=1)> Public dmDriverExtraData As Byte()
            End Structure

            ''' <summary>
            ''' In-memory form of a PrnNNN.inf file; the Long fields are read and written as Int32,
            ''' and t_TrayU Nothing means no stored trays.
            ''' </summary>
            Public Structure AltCtrlDef
                Public iVersion As Long
                Public iSatzlaenge As Long
                Public iHeader As Long
                <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=200)> Public cPrinterName As String
                <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=200)> Public cDriverName As String
                <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=16)> Public cFileName As String
                Public iAnzSaetze As Long

                Public t_TrayU() As CtrlDefinition
            End Structure

            ''' <summary>
            ''' One stored tray: its name, two Int32 values held as IntPtr, the public DEVMODE and
            ''' the driver bytes that belong to it.
            ''' </summary>
            Public Structure CtrlDefinition
                <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=100)> Public cTrayName As String
                Public iFlag As IntPtr
                Public iTrayNr As IntPtr
                Public DEVMODE As DEVMODE
                Public dmExtraData As Byte()
            End Structure

            ''' <summary>
            ''' Fenster-Handle für die Druckerdialoge
            ''' </summary>
            Public Property Handle() As IntPtr
                Get
                    ' The window handle is passed to DocumentProperties as its parent window.
                    Return iHandle
                End Get
                Set(value As IntPtr)
                    iHandle = value
                End Set
            End Property

            ''' <summary>
            ''' Puffer für DevMode
            ''' </summary>
            Private oDevModeBuffer As Byte()
            ''' <summary>
            ''' Managed copy of the full DEVMODE (public part plus driver bytes) from the last
            ''' GetAPIPrinterSettings; it survives the freeing of the unmanaged blocks.
            ''' </summary>
            Public ReadOnly Property DevModeBuffer() As Byte()
                Get
                    Return oDevModeBuffer
                End Get
            End Property

            ''' <summary>
            ''' No parent window; DocumentProperties then gets a zero handle.
            ''' </summary>
            Public Sub New()
                iHandle = IntPtr.Zero

            End Sub

            Public Sub New(ByVal hwnd As IntPtr)

                Me.iHandle = hwnd

            End Sub

            ''' <summary>
            ''' sets the specified printer name to the default printer
            ''' </summary>
            Friend Function SetPrinterAsDefault(sPrinterName As String) As Boolean

                ' The ANSI SetDefaultPrinter makes the named printer the user's default.
                Dim bSuccess As Boolean = SetDefaultPrinter(sPrinterName)

                If Not bSuccess Then

                    ' Throws instead of returning False; the error code comes from
                    ' Helper.GetLastError.
                    Throw New System.ComponentModel.Win32Exception(Helper.GetLastError)

                End If

                Return bSuccess

            End Function

            Private Function GetDefaultPrinter() As String
                ' A 128-character NUL buffer; the API writes into it and at most 127 characters
                ' are allowed.
                Dim bufferSize As String = StrDup(128, Chr(0))
                Dim ret As Integer
                Dim key As String = "WINDOWS"
                Dim section As String = "DEVICE"
                Dim defaultValue As String = ""

                ' Passes "WINDOWS" as the section and "DEVICE" as the entry, whatever the variable
                ' names say; the return value is the number of characters copied.
                ret = Convert.ToInt32(GetProfileString(key, section, defaultValue, bufferSize, 127))
                ' Cuts the buffer to the copied length, so an empty or missing entry gives an
                ' empty string.
                bufferSize = bufferSize.Substring(0, ret)

                Return bufferSize

            End Function

            Friend Function ShowPrinterProperties(ByVal sPrinterName As String, ByVal iParentHwnd As IntPtr) As Integer
                Dim iresult As Integer

                ' Open the printer.
                PrinterValues.pDatatype = IntPtr.Zero
                PrinterValues.pDevMode = IntPtr.Zero
                ' Opening with full access is needed before PrinterProperties can change settings
                ' in the dialog.
                PrinterValues.DesiredAccess = PRINTER_ALL_ACCESS


                nRet = CInt(APIPrinter.OpenPrinter(sPrinterName, hPrinter, PrinterValues))

                If nRet = 0 Then
                    lastError = Marshal.GetLastWin32Error()
                    ' An open failure is thrown to the caller instead of being traced.
                    Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                End If

                ' The dialog is modal to iParentHwnd; the Boolean result becomes 1 or 0.
                iresult = Convert.ToInt32(APIPrinter.PrinterProperties(iParentHwnd, hPrinter))

                If hPrinter <> IntPtr.Zero Then
                    ' Closes the handle after the dialog and resets the field so a later close
                    ' cannot use it again.
                    APIPrinter.ClosePrinter(hPrinter)
                    hPrinter = IntPtr.Zero
                End If

                Return iresult

            End Function

            ''' <summary>
            ''' Returns the text after the last comma of the profile's device entry, e.g.
            ''' "Desk,winspool,Ne01:" gives "Ne01:"; without a comma the result is empty.
            ''' </summary>
            Friend Function GetDefaultPrinterDevice() As String

                Dim sDefault As String
                Dim cDelimiter As Char = ","c
                Dim sDevice As String = String.Empty

                sDefault = GetDefaultPrinter()

                ' Scans backwards so the last comma decides where the device part starts.
                For i As Integer = sDefault.Length - 1 To 0 Step -1

                    If Asc(sDefault.Substring(i, 1)) = Asc(cDelimiter) Then

                        sDevice = sDefault.Substring(i + 1, sDefault.Length - i - 1)
                        Exit For

                    End If
                Next

                Return sDevice

            End Function

            ''' <summary>
            ''' Setzen eines Duplexmodus
            ''' </summary>
            ''' <param name="sPrinterName">Druckername</param>
            ''' <param name="nDuplex">DuplexModus</param>
            ''' <returns>Erfolg</returns>
            Friend Function SetPrinterDuplex(ByVal sPrinterName As String,
                                             ByVal nDuplex As Duplex) As Boolean

                ' False when the read, the byte conversion or the write fails.
                Dim bSuccess As Boolean = False

                Try
                    ' Reads and closes the printer, leaving only DevModeBuffer filled for the
                    ' change below.
                    GetAPIPrinterSettings(sPrinterName, True)

                    ' Writes only the low byte of the duplex value at a fixed offset of the raw
                    ' buffer; Duplex.Default (-1) cannot be converted to Byte and ends in the
                    ' Catch with False.
                    oDevModeBuffer(62) = CType(nDuplex, Byte)

                    ' The byte-array overload writes the whole buffer, so the driver bytes read
                    ' above go back unchanged.
                    bSuccess = ChangePrinterSetting(sPrinterName, oDevModeBuffer)

                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("SetPrinterDuplex",
                                         "Fehler",
                                         ex.Message)
                    End If

                End Try

                Return bSuccess

            End Function

            ''' <summary>
            ''' Applies only dmDefaultSource, dmOrientation, dmPaperSize and dmDuplex from PS; every
            ''' other field and the driver bytes come from a fresh read.
            ''' </summary>
            Friend Function ChangePrinterSetting(ByVal PrinterName As String, ByVal PS As DEVMODE) As Boolean

                Try

                    ' Refuses PS when dmDuplex is outside 1 to 3, e.g. 0 from a zeroed DEVMODE, so
                    ' callers that read the DEVMODE first must get a valid duplex value from the
                    ' driver.
                    If PS.dmDuplex < 1 Or PS.dmDuplex > 3 Then
                        Throw New ArgumentOutOfRangeException("Duplex-Einstellungswert nicht in Wertemenge")
                    End If


                    ' bClosePrinter False keeps hPrinter, pinfo, ptrPrinterInfo and yDevModeData
                    ' alive for the SetPrinter call below.
                    dm = GetAPIPrinterSettings(PrinterName, False)
                    dm.dmDefaultSource = PS.dmDefaultSource
                    dm.dmOrientation = PS.dmOrientation
                    dm.dmPaperSize = PS.dmPaperSize
                    dm.dmDuplex = PS.dmDuplex


                    ' Overwrites only the public part at the start of yDevModeData; the driver
                    ' bytes behind it stay as DocumentProperties returned them.
                    Marshal.StructureToPtr(dm, yDevModeData, False)
                    pinfo.pDevMode = yDevModeData
                    ' A zero security descriptor makes SetPrinter level 2 leave the printer's
                    ' security unchanged.
                    pinfo.pSecurityDescriptor = IntPtr.Zero
                    ' Writes the structure back into the GetPrinter buffer, which is large enough
                    ' because it held this structure before; fDeleteOld is False because the
                    ' strings inside point into that same buffer.
                    Marshal.StructureToPtr(pinfo, ptrPrinterInfo, False)
                    lastError = Marshal.GetLastWin32Error()
                    nRet = CInt(APIPrinter.SetPrinter(hPrinter, 2, ptrPrinterInfo, 0))

                    If nRet = 0 Then
                        lastError = Marshal.GetLastWin32Error()
                        Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                    End If

                    If hPrinter <> IntPtr.Zero Then
                        APIPrinter.ClosePrinter(hPrinter)
                        hPrinter = IntPtr.Zero
                    End If

                    ' Releases the GetPrinter and DEVMODE blocks once SetPrinter has used them.
                    FreeMemory()

                Catch ex As Exception

                    nRet = 0

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("ChangePrinterSetting",
                                         "Fehler 1",
                                         ex.Message)
                    End If

                End Try

                Return Convert.ToBoolean(nRet)

            End Function

            ''' <summary>
            ''' The caller owns the memory behind edm and must keep it valid until this call
            ''' returns; it is not freed here.
            ''' </summary>
            Friend Function ChangePrinterSetting(PrinterName As String, edm As IntPtr) As Boolean

                Try
                    ' Opens the printer and fills pinfo, leaving the handle open for SetPrinter.
                    dm = GetAPIPrinterSettings(PrinterName, False)

                    pinfo.pDevMode = edm 'make printer setting effect to the 2nd pointer
                    pinfo.pSecurityDescriptor = IntPtr.Zero
                    Marshal.StructureToPtr(pinfo, ptrPrinterInfo, False)
                    lastError = Marshal.GetLastWin32Error()
                    nRet = CInt(APIPrinter.SetPrinter(hPrinter, 2, ptrPrinterInfo, 0))

                    If nRet = 0 Then
                        lastError = Marshal.GetLastWin32Error()
                        Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                    End If

                    If hPrinter <> IntPtr.Zero Then
                        APIPrinter.ClosePrinter(hPrinter)
                        hPrinter = IntPtr.Zero
                    End If

                    FreeMemory()

                Catch ex As Exception

                    nRet = 0

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("ChangePrinterSetting",
                                         "Fehler 2",
                                         ex.Message)
                    End If

                End Try

                Return Convert.ToBoolean(nRet)

            End Function

            ''' <summary>
            ''' Takes a full DEVMODE buffer (public part plus driver bytes), as returned by
            ''' GetPrinterDEVMODESettings or built by SetAlternativenSchacht.
            ''' </summary>
            Friend Function ChangePrinterSetting(ByVal PrinterName As String, ByVal oExtDEVMODE As Byte()) As Boolean

                ' Zero until allocation, so the Finally block can test whether there is anything
                ' to free.
                Dim ExtPTR As IntPtr

                Try
                    ' A Nothing array makes this throw before any allocation, and the result is
                    ' False.
                    ExtPTR = Marshal.AllocHGlobal(oExtDEVMODE.Length)
                    Marshal.Copy(oExtDEVMODE, 0, ExtPTR, oExtDEVMODE.Length)

                    ' Records the block in the shared field; the same block is freed in the
                    ' Finally of this call.
                    iExtDevModePtr = ExtPTR

                    dm = GetAPIPrinterSettings(PrinterName, False)

                    ' Only the DEVMODE pointer of the freshly read PRINTER_INFO_2 is swapped, so
                    ' every other printer setting is written back as read.
                    pinfo.pDevMode = ExtPTR 'make printer setting effect to the 2nd pointer
                    pinfo.pSecurityDescriptor = IntPtr.Zero
                    Marshal.StructureToPtr(pinfo, ptrPrinterInfo, False)
                    lastError = Marshal.GetLastWin32Error()
                    nRet = CInt(APIPrinter.SetPrinter(hPrinter, 2, ptrPrinterInfo, 0))

                    If nRet = 0 Then
                        lastError = Marshal.GetLastWin32Error()
                        Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                    End If

                Catch ex As Exception

                    nRet = 0

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("ChangePrinterSetting",
                                         "Fehler 3",
                                         ex.Message)
                    End If

                Finally

                    ' The Finally closes the handle and frees the copied block whether SetPrinter
                    ' succeeded or not.
                    If hPrinter <> IntPtr.Zero Then
                        APIPrinter.ClosePrinter(hPrinter)
                        hPrinter = IntPtr.Zero
                    End If

                    If ExtPTR <> IntPtr.Zero Then
                        Marshal.FreeHGlobal(ExtPTR)
                    End If

                End Try

                Return Convert.ToBoolean(nRet)

            End Function

            ''' <summary>
            ''' With bClosePrinter False the handle and unmanaged blocks stay open for a following
            ''' ChangePrinterSetting; with True they are closed and freed before returning. A
            ''' failure always returns an all-zero DEVMODE.
            ''' </summary>
            Public Function GetAPIPrinterSettings(ByVal PrinterName As String, Optional bClosePrinter As Boolean = True) As DEVMODE

                Try

                    PrinterValues.pDatatype = IntPtr.Zero
                    PrinterValues.pDevMode = IntPtr.Zero
                    PrinterValues.DesiredAccess = PRINTER_ALL_ACCESS

                    ' OpenPrinter with full access; a refusal throws and is handled by the Catch
                    ' below.
                    nRet = CInt(APIPrinter.OpenPrinter(PrinterName,
                                                       hPrinter,
                                                       PrinterValues))

                    If nRet = 0 Then
                        lastError = Marshal.GetLastWin32Error()
                        Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                    End If

                    ' The size query passes no buffer, so only nBytedNeedes is of interest here.
                    APIPrinter.GetPrinter(hPrinter, 2, IntPtr.Zero, 0, nBytedNeedes)

                    ' A zero size means the query produced nothing usable.
                    If nBytedNeedes <= 0 Then

                        Throw New Exception("nicht genügend Speicher")

                    Else

                        ' The buffer must keep its size because ChangePrinterSetting later writes
                        ' PRINTER_INFO_2 back into it.
                        ptrPrinterInfo = Marshal.AllocHGlobal(CInt(nBytedNeedes))
                        nRet = CInt(APIPrinter.GetPrinter(hPrinter,
                                                          2,
                                                          ptrPrinterInfo,
                                                          nBytedNeedes,
                                                          nJunk))
                        If nRet = 0 Then

                            lastError = Marshal.GetLastWin32Error()
                            Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())

                        Else

                            ' The string members of pinfo point into ptrPrinterInfo, so that block
                            ' must stay allocated while pinfo is used with SetPrinter.
                            pinfo = CType(Marshal.PtrToStructure(ptrPrinterInfo,
                                                                 GetType(PRINTER_INFO_2)), PRINTER_INFO_2)

                            ' Some printers have no DEVMODE in PRINTER_INFO_2; one is then built
                            ' with DocumentProperties so that SetPrinter has one to apply.
                            If pinfo.pDevMode = IntPtr.Zero Then
                                ' If DEVMODE is empty, use information from the PRINTER_INFO_2 structure Get
                                ' the number of bytes.
                                sizeOfDevMode = APIPrinter.DocumentPropterties(iHandle,
                                                                               hPrinter,
                                                                               PrinterName,
                                                                               IntPtr.Zero,
                                                                               IntPtr.Zero,
                                                                               0)

                                ' Allocate enough memory for a DEVMODE structure.
                                ptrDM = Marshal.AllocCoTaskMem(sizeOfDevMode)


                                ' A negative result or a zero pointer means no DEVMODE could be
                                ' obtained.
                                If APIPrinter.DocumentPropterties(iHandle,
                                                                  hPrinter,
                                                                  PrinterName,
                                                                  ptrDM,
                                                                  IntPtr.Zero,
                                                                  DM_IN_BUFFER Or DM_OUT_BUFFER) < 0 OrElse ptrDM = IntPtr.Zero Then
                                    Throw New Exception("Keine DEVMODE-Struktur erhalten")
                                End If

                                ' Set the PRINTER_INFO_2 structure's DEVMODE member to ptrDM.
                                pinfo.pDevMode = ptrDM

                            End If

                            ' Fill in the DEVMODE structure. Get the number of bytes.
                            intError = APIPrinter.DocumentPropterties(iHandle,
                                                                      hPrinter,
                                                                      PrinterName,
                                                                      IntPtr.Zero,
                                                                      IntPtr.Zero,
                                                                      0)
                            ' The full DEVMODE size including driver bytes; it is kept for the
                            ' managed copy below, because intError is reused for the next call's
                            ' result.
                            Dim iDevModeSize As Integer = intError

                            ' Allocate enough memory for a DEVMODE structure.
                            yDevModeData = Marshal.AllocHGlobal(intError)


                            ' Get the DEVMODE structure.
                            intError = APIPrinter.DocumentPropterties(iHandle,
                                                                      hPrinter,
                                                                      PrinterName,
                                                                      yDevModeData,
                                                                      IntPtr.Zero,
                                                                      2)

                            ' Fill in the members of the managed DEVMODE structure.
                            dm = CType(Marshal.PtrToStructure(yDevModeData, GetType(DEVMODE)), DEVMODE)
                            ' DevModeBuffer gets all bytes, e.g. a reported size of 720 with
                            ' dmSize 220 gives 220 public bytes followed by 500 driver bytes.
                            ReDim oDevModeBuffer(iDevModeSize - 1)
                            Marshal.Copy(yDevModeData, oDevModeBuffer, 0, iDevModeSize)

                            ' nRet still holds the result of the second GetPrinter call here.
                            If nRet = 0 Or hPrinter = IntPtr.Zero Then

                                lastError = Marshal.GetLastWin32Error()
                                Throw New System.ComponentModel.Win32Exception(Marshal.GetLastWin32Error())
                            End If
                        End If
                    End If

                    ' Closing resets hPrinter and frees the unmanaged blocks; DevModeBuffer stays
                    ' filled.
                    If bClosePrinter Then
                        APIPrinter.ClosePrinter(hPrinter)
                        hPrinter = IntPtr.Zero
                        FreeMemory()
                    End If

                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("GetAPIPrinterSettings",
                                         "Fehler",
                                         ex.Message)
                    End If

                    ' An all-zero DEVMODE is the failure result; callers test dmDeviceName or rely
                    ' on the zero fields.
                    dm = Nothing

                    ' Cleanup runs on every failure, so a half-finished read does not leave the
                    ' handle or the buffers behind.
                    APIPrinter.ClosePrinter(hPrinter)
                    hPrinter = IntPtr.Zero
                    FreeMemory()

                End Try

                Return dm

            End Function

            ''' <summary>
            ''' Each block is freed in its own Try so that an error with one does not keep the
            ''' others allocated.
            ''' </summary>
            Private Sub FreeMemory()

                Try
                    'Free the allocated memory.
                    If ptrPrinterInfo <> IntPtr.Zero Then
                        Marshal.FreeHGlobal(ptrPrinterInfo)
                        ' Resetting to zero keeps a later FreeMemory call from freeing the same
                        ' block twice.
                        ptrPrinterInfo = IntPtr.Zero
                    End If

                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("FreeMemory",
                                         "Fehler 1",
                                         ex.Message)
                    End If

                End Try

                Try

                    If yDevModeData <> IntPtr.Zero Then
                        Marshal.FreeHGlobal(yDevModeData)
                        ' yDevModeData came from AllocHGlobal, so it is released with FreeHGlobal.
                        yDevModeData = IntPtr.Zero
                    End If

                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("FreeMemory",
                                         "Fehler 2",
                                         ex.Message)
                    End If

                End Try

                Try

                    If ptrDM <> IntPtr.Zero Then
                        ' ptrDM came from AllocCoTaskMem, so it needs FreeCoTaskMem instead of
                        ' FreeHGlobal.
                        Marshal.FreeCoTaskMem(ptrDM)
                        ptrDM = IntPtr.Zero
                    End If

                Catch ex As Exception

                    If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug.RADebugApiAufrufError) Then
                        oXPTrace.Monitor("FreeMemory",
                                         "Fehler 3",
                                         ex.Message)
                    End If

                End Try

            End Sub

        End Class

    End Class

End Namespace
