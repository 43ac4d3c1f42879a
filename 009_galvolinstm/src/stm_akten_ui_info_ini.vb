' Module-wide helpers for the file view: display switches read once from the runtime
' configuration, per-user registry storage of grid sort order and of form and column sizes, and
' the start of the address search. Sizes are stored in twips and converted back with the current
' DPI, so LeseGroesse only finds what SchreibeGroesse stored under the same key name. The search
' start passes the search term through the user's RAINFO.INI and sets the shared altagestartet
' flag while a search runs.
Imports galvolin.ui
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports System.Drawing
Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms

Module stm_akten_ui_info_ini

    Private Const MAX_PATH As Short = 260
    'Zur Suchakte
    Public suchakte As String

    Public altagestartet As Boolean

    Public usercontrolhwnd As Integer

    Public gbDebugmodus As Boolean

    Public gyAktenanzeige As Byte

    Private wmRaRefreshMessage As Integer
    Private wmMouseEnterMessage As Integer

    Private mahnstufe_anzeigen As Boolean
    Private mahnstufe_anzeigen_bereits_geladen As Boolean
    Private sachbearbeiter_referat_anzeigen As Boolean
    Private sachbearbeiter_referat_anzeigen_geladen As Boolean

    ''' <summary>
    ''' Reads Container2 from the DDE section of RAINFO.INI in the current user's folder below the
    ''' data path, trimmed, into B; the Short result is never assigned, so only B carries the value.
    ''' </summary>
    Private Function Info_ReadContainer(ByRef B As String) As Short
        Dim datei As String

        datei = RARuntime.Instance.RAPlatz.sDatPath + "\benutzer\" + RAclsBenutzer.Instance.lNummer.ToString + "\RAINFO.INI"
        B = Trim$(RARuntime.Instance.RAGetProfile("DDE", "Container2", vbNullString, datei))

    End Function

    ''' <summary>
    ''' Stores the term as Container2 next to the fixed marker ALTA in Container1; startalta calls
    ''' this before Info_ReadContainer reads Container2 back.
    ''' </summary>
    Private Function Info_WriteContainer(ByVal B As String) As Short
        Dim datei As String

        datei = RARuntime.Instance.RAPlatz.sDatPath + "\benutzer\" + RAclsBenutzer.Instance.lNummer.ToString + "\RAINFO.INI"
        RARuntime.Instance.RAPutProfile("DDE", "Container1", "ALTA", datei)
        RARuntime.Instance.RAPutProfile("DDE", "Container2", B, datei)

        ' RAINFO.INI soll nur eine Container-Zeile haben, daher die Pfad-Zeile loeschen
        RARuntime.Instance.RAPutProfile("DDE", "Container3", vbNullString, datei)

    End Function

    Public ReadOnly Property MahnstufeAnzeigen() As Boolean
        Get
            ' The loaded flag is set before the lookup, so the setting is read once per process;
            ' if the lookup throws, later calls return False without a retry.
            If Not mahnstufe_anzeigen_bereits_geladen Then
                mahnstufe_anzeigen_bereits_geladen = True
                mahnstufe_anzeigen = RARuntime.Instance.RADat(137).Contains("G")
            End If
            Return mahnstufe_anzeigen
        End Get
    End Property

    Public ReadOnly Property SachbearbeiterReferatAnzeigen() As Boolean
        Get
            If Not sachbearbeiter_referat_anzeigen_geladen Then
                sachbearbeiter_referat_anzeigen_geladen = True
                ' Same one-time caching as MahnstufeAnzeigen, here testing the string setting 249
                ' for Q.
                sachbearbeiter_referat_anzeigen = RARuntime.Instance.RADatDollar(249).Contains("Q")
            End If
            Return sachbearbeiter_referat_anzeigen
        End Get
    End Property

    ''' <summary>
    ''' The index is stored one-based under '&lt;name&gt;-OCX': index 2 is written as 3 and read
    ''' back as 2, and a stored 0 reads as -1.
    ''' </summary>
    Public Property GridSortColumnIndex(ByVal sWelchersOCX As String) As Integer
        Get
            Dim nSort As Integer
            Dim objReg As RAclsRegistry

            objReg = CreateRegistryClass()

            objReg.QueryUserInformationLong(sWelchersOCX & "-OCX", "SortColumnIndex", nSort)
            GridSortColumnIndex = nSort - 1
        End Get
        Set(ByVal Value As Integer)
            Dim objReg As RAclsRegistry

            objReg = CreateRegistryClass()

            objReg.WriteUserInformationLong(sWelchersOCX & "-OCX", "SortColumnIndex", Value + 1)

        End Set
    End Property
    Public Property GridSortDescending(ByVal sWelchersOCX As String) As Boolean
        Get
            Dim nSort As Integer
            Dim objReg As RAclsRegistry

            objReg = CreateRegistryClass()

            objReg.QueryUserInformationLong(sWelchersOCX & "-OCX", "SortDescending", nSort)
            ' Only a stored 1 means descending.
            GridSortDescending = (nSort = 1)
        End Get
        Set(ByVal Value As Boolean)
            Dim objReg As RAclsRegistry
            Dim nSort As Integer

            objReg = CreateRegistryClass()
            If Value Then nSort = 1 Else nSort = 0
            objReg.WriteUserInformationLong(sWelchersOCX & "-OCX", "SortDescending", nSort)

        End Set
    End Property

    Public ReadOnly Property IsInDebugMode As Boolean
        Get
            ' Always False; gbDebugmodus is not consulted.
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Each call builds a fresh registry object with fixed company and product names, so every
    ''' setting in this module shares one key root.
    ''' </summary>
    Private Function CreateRegistryClass() As RAclsRegistry

        Dim objReg As RAclsRegistry
        objReg = New RAclsRegistry
        objReg.Company = "SELVOLIO"
        objReg.ProductName = "SELVOLIO"
        Return objReg

    End Function

    Public Sub SchreibeGroesse(ByVal sWelchersOCX As String, xpGListe As DataGridView)
        Dim i As Integer
        Dim sColWidths As String
        Dim oRRForm As Form
        Dim objReg As RAclsRegistry

        If (xpGListe Is Nothing) Then Exit Sub

        oRRForm = xpGListe.FindForm()
        If (oRRForm Is Nothing) Then Exit Sub

        objReg = CreateRegistryClass()

        ' The Adressen list is stored as AdressenNeu unless setting 260 contains AOCX.
        If (Not (InStr(RARuntime.Instance.RADat(260), "AOCX") <> 0) And (sWelchersOCX = "Adressen")) Then
            sWelchersOCX = "AdressenNeu"
        End If
        Dim g As Graphics = oRRForm.CreateGraphics
        ' Pixels become twips, which is 1440 per inch divided by the DPI: 800 px at 96 DPI is
        ' stored as 12000. The height also uses DpiX.
        objReg.WriteUserInformationLong(sWelchersOCX & "-OCX", "Width", oRRForm.Width * 1440 / g.DpiX)
        objReg.WriteUserInformationLong(sWelchersOCX & "-OCX", "Height", oRRForm.Height * 1440 / g.DpiX)

        sColWidths = ""


        ' Widths are joined with semicolons in column order, so 100 px and 200 px at 96 DPI give
        ' '1500;3000'.
        For i = 0 To xpGListe.ColumnCount - 1
            If i >= 1 Then sColWidths = sColWidths & ";"
            sColWidths = sColWidths & CInt(xpGListe.Columns(i).Width * 1440 / g.DpiX)
        Next
        g.Dispose()
        objReg.WriteUserInformationString(sWelchersOCX & "-OCX", "ColWidths", sColWidths)
        objReg = Nothing

    End Sub

    ''' <summary>
    ''' Does the reverse of SchreibeGroesse. It returns False when the grid has no form or no width
    ''' is stored, and otherwise resizes the form and the columns and returns True. Adressen is not
    ''' renamed here.
    ''' </summary>
    Public Function LeseGroesse(ByVal sWelchersOCX As String, xpGListe As DataGridView) As Boolean
        Dim sColWidths As String
        Dim nHeight, nWidth As Integer
        Dim i, ntop As Integer
        Dim sWithFlex, Colwidths() As String
        Dim oRRForm As Form
        Dim objReg As RAclsRegistry

        sColWidths = ""

        If (xpGListe Is Nothing) Then
            LeseGroesse = False
            Exit Function
        End If
        oRRForm = xpGListe.FindForm()
        If (oRRForm Is Nothing) Then
            LeseGroesse = False
            Exit Function
        End If
        objReg = CreateRegistryClass()

        objReg.QueryUserInformationLong(sWelchersOCX & "-OCX", "Height", nHeight)
        objReg.QueryUserInformationLong(sWelchersOCX & "-OCX", "Width", nWidth)
        objReg.QueryUserInformationString(sWelchersOCX & "-OCX", "ColWidths", sColWidths)

        If nWidth <> 0 Then

            Dim g As Graphics = oRRForm.CreateGraphics

            ' Twips back to pixels: 12000 * 96 / 1440 = 800. PerformLayout lays out the resized
            ' form before the column widths are set.
            oRRForm.Height = (nHeight * g.DpiX / 1440)
            oRRForm.Width = (nWidth * g.DpiX / 1440)
            oRRForm.PerformLayout()

            Colwidths = Split(sColWidths, ";")
            ' ntop limits the loop to both the stored entries and the existing columns. Three
            ' entries (UBound 2) on a five-column grid give 2; on a two-column grid the second
            ' check cuts 2 to 1.
            If xpGListe.ColumnCount < UBound(Colwidths) Then
                ntop = xpGListe.ColumnCount - 1
            Else
                ntop = UBound(Colwidths)
            End If
            If ntop > xpGListe.ColumnCount - 1 Then
                ntop = xpGListe.ColumnCount - 1
            End If
            For i = 0 To ntop
                ' A stored 0 leaves that column's current width.
                If Colwidths(i) > 0 Then xpGListe.Columns(i).Width = ((Integer.Parse(Colwidths(i)) * (g.DpiX)) / 1440)
            Next

            g.Dispose()

            LeseGroesse = True
        Else
            ' size kann nicht bestimmt werden
            LeseGroesse = False
        End If

    End Function

    ''' <summary>
    ''' Only copies Source.AdressNummer, converted with Val, into newAdresseNr. altagestartet is
    ''' True during that step and is reset on both the normal path and the error path, where a
    ''' message box shows the error.
    ''' </summary>
    Public Sub ImportDatenPoolAdresseUsingAlta(ByRef Source As AdressInfoClass, ByVal altaCaption As String, ByRef newAdresseNr As Integer)

        Dim AdresseNummerString As String = Source.AdressNummer.ToString

        On Error GoTo fehler

        Dim sourcepooldatpath As String = "SourcePoolPath:" + Source.Poolpath

        altagestartet = True

        If Not String.IsNullOrEmpty(AdresseNummerString) Then
            newAdresseNr = Val(AdresseNummerString)
        End If

        altagestartet = False

        Exit Sub

fehler:
        altagestartet = False
        If Err.Number > 0 Then
            MsgBox("Fehler: " & Err.Number & vbCrLf & Err.Description & vbCrLf & "Zeile: " & Erl(), MsgBoxStyle.Information, "32Akten.OCX")
            Err.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Takes one of three routes. If AltaAlsExeStarten is False and rmx is unset or the host is
    ''' WINWORD, the search goes to another process and the method returns. Otherwise, unless
    ''' setting 268 contains alta, a COM object runs the search. In every other case control falls
    ''' through to fehler.
    ''' </summary>
    Public Sub startalta(ByRef adreingabe As XPTextBox, ByVal caption As String, ByVal AltaAlsExeStarten As Boolean)

        On Error GoTo fehler

        Dim befehl, eingabe As String

        If AltaAlsExeStarten = False Then

            Dim eprozess As Process = System.Diagnostics.Process.GetCurrentProcess()

            If String.IsNullOrEmpty(System.Environment.GetEnvironmentVariable("rmx")) = True Or eprozess.ProcessName.ToUpper = "WINWORD" Then
                'Wenn Winword etwa die Notifierin COmserver ist, keine Suchakte auslösen
                If RARuntime.Instance.RAlHwnd32ra = 0 Then
                    ' Without a runtime handle, the launcher is started with the search program as
                    ' its shell argument. With a handle, the parent window handle is sent as eight
                    ' hex digits, e.g. HWND00001A2B.
                    Process.Start(Path.Combine(RARuntime.Instance.RAPlatz.sLocalInstallDrive, "ra", "winexe", "rmx.32ra.exe"), "/XShellEx=" + Path.Combine(RARuntime.Instance.RAPlatz.sExePath, "32alta.exe"))
                Else
                    RARuntime.Instance.RASendTo32RA(String.Empty, "ALTGRA", "HWND" + adreingabe.Parent.Handle.ToString("X8"))
                End If
                Exit Sub
            ElseIf InStr(RARuntime.Instance.RADat(268), "alta") = 0 Then

                Dim CoreObj As String = "AltaDLL.ALTAStartClass"

                Dim o As Object = CreateObject(CoreObj)

                On Error GoTo fehler

                befehl = adreingabe.Text

                eingabe = "1"

                ' Text that Val reads as 0 is sent as no term. The caption then gets the prefix 0
                ' instead of 1, e.g. '0Adressen' rather than '1Adressen'.
                If Val(befehl) = 0 Then
                    befehl = Nothing
                    eingabe = "0"
                End If

                altagestartet = True
                o.Start(1, False, eingabe + caption, Nothing, befehl, Nothing)

                ' After Start, befehl is compared as a string: '123' > '0' is copied into the box,
                ' while '-1' sorts below '0' and clears it.
                If befehl > vbNullString Then
                    If befehl > "0" Then
                        adreingabe.Text = befehl
                    ElseIf befehl = "-1" Then
                        adreingabe.Text = Nothing
                    End If

                End If
                altagestartet = False

                Exit Sub
            End If
        End If

fehler:
        ' Reached by an error or by falling through. A nonzero error is shown first. Then the term
        ' is written, read back and copied into the box only if it is neither empty nor 0. While
        ' altagestartet is True this block is skipped.
        If (Not altagestartet) Then

            If Err.Number > 0 Then
                MsgBox("Fehler: " & Err.Number & vbCrLf & Err.Description & vbCrLf & "Zeile: " & Erl(), MsgBoxStyle.Information, "32Akten.OCX")
                Err.Clear()
            End If

            Dim altmenubefehl, Inst As String
            befehl = adreingabe.Text

            If Val(befehl) = 0 Then
                befehl = Nothing
                Inst = "0"
            Else
                Inst = "1"
            End If

            Info_WriteContainer(befehl)

            altmenubefehl = RARuntime.Instance.RAPlatz.sExePath + "\32alta.exe " + CStr(RAclsBenutzer.Instance.lNummer) + Chr(RASTRING_TRENNER) + Inst
            altagestartet = True
            Cursor.Current = Cursors.WaitCursor
            Cursor.Current = Cursors.Arrow

            Call Info_ReadContainer(befehl)

            If befehl <> vbNullString And befehl <> "0" Then adreingabe.Text = befehl
            altagestartet = False

        End If
    End Sub

    ''' <summary>
    ''' Sets the passed variable to True; its own result is never assigned.
    ''' </summary>
    Private Function SetTrue(ByRef Value As Boolean) As Boolean
        Value = True
    End Function

    Public Function GetModuleFileNameVB() As String
        ' Returns the assembly name, not a file path.
        Return My.Application.Info.AssemblyName
    End Function

End Module
