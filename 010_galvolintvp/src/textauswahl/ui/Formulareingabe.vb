Option Strict Off
Option Explicit On
Imports System.Drawing
Imports System.IO
Imports TXTextControl
Imports galvolin.common.systemroutinen
Imports talrevik.business.stammdaten.mandant
Imports galvolin.common
Imports galvolin.common.ramain
Imports System.Runtime.InteropServices
Imports talrevik.central.win.definitions
Imports galvolin.common.xptrace
Imports talrevik.central.user.interface.components

Imports galvolin.tvp.textauswahl.altedaten

Namespace textauswahl.ui

Partial Friend Class frmTextauswahl
    Inherits System.Windows.Forms.Form

    'Nicht mehr verwendet, temporär nur zulässig für Notariate (kopieren)
    Private Sub EBuchTextformularbuchToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EBuchTextformularbuchToolStripMenuItem.Click
        MsgBox("Nicht mehr verfügbar!", MsgBoxStyle.OkOnly, "TB-K.lit")
        Return
    End Sub

    ''' <summary>
    '''  Einlesen KennzeichenAktuell aus allen Masken
    '''   (wird dann auch als Einzeldatei im Ordner Masken abgelegt) - das ist aber nicht das "UsageCount" !!
    ''' </summary>
    ''' <param name="sKey">Wenn gefüllt dann nur aus bestimmten Masken...obsolet aber nicht unterdrückt</param>
    ''' <returns>flag: War es erfolgreich</returns>
    ''' <remarks>nur zur Info:
    '''          Aktuell wird "GehHauptpool" hier nicht verwendet, K-Aktuell enthält ja nur Artnummern in/aus Formularbücher bzw. <EF>..!
    '''          "GehHauptpool" hat nur Sinn für Text.p
    ''' </remarks>
    Private Function LiesKennzeichenAktuellAusMasken(ByVal sKey As String) As Boolean

        Try
            Dim uds As Integer = 0
            'Wenn Anwender über Verwalten auf Button "Aktualisieren" der K.aktuell-Info tippt
            ' --> alle Masken lesen und nach Inhalt untersuchen
            'NEU: Direktmodus zum Aktualisieren des Kennzeichens!
            clsDatenbank.FillNextDirekt("MASKEKZ", sKey, uds, TreeView1, MitDateinamenToolStripMenuItem.Checked = True, mksTitel)

            ' Returns True whenever FillNextDirekt throws nothing; no result of it is checked.
            Return True
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            GenerateError("LiesKennzeichenAktuellAusMasken")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' das Hauptfeature, die Extrahierung des Import-Masken-Formulars findet statt
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>der Timerwert ist gesteuert von einer computerabhängigen Performance-Berechnung</remarks>
    Private Sub NotariatImport_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrNotariatImport.Tick

        ' A tick at any interval other than 100 does no import. It sets 100, stops the timer and
        ' only lays out the splitter. The import runs only on a tick after the timer has been
        ' started again at 100.
        If tmrNotariatImport.Interval <> 100 Then
            tmrNotariatImport.Interval = 100
            tmrNotariatImport.Stop()
            NEU_Handle_SplitContainer1_SplitterMoved()
            Exit Sub
        End If

        Dim Maske As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "MAS\masknot0.TXT"

        ' Stopped before importing, so ticks dispatched while the import and its message box run
        ' the message loop cannot start a second import.
        tmrNotariatImport.Stop()
        If RARuntime.Instance.RAFileExist(Maske) Then
            ShowStatus("Import Notariatstexte...")
            EinfuegenTexteAusOrdnerOderMaske(False, Maske)
            ShowStatus("")
            Helper.ZeigeRAMsgBox("Maske mit Notariatstexten wurde importiert.", True, mksTitel)
            If oStructurTable IsNot Nothing Then
                oStructurTable.Rows.Clear()
            End If
            ' Set around the write so the watcher event caused by this write takes the own-write
            ' branch. That branch updates dtStruktur instead of reporting a change from another
            ' workstation.
            mbStrukturWirdAktualisiert = True
            clsBackendXML.SchreibeXML()
            mbStrukturWirdAktualisiert = False

        End If

    End Sub


    ''' <summary>
    ''' ermittelt Recht zur Eingabe von Textbausteinen '^' oder '#' und Totalentfernung bzw. Speicheränderung des Textauswahl-Hauptpools, clsBackend.vb, FillFolder, ...
    ''' </summary>
    ''' <param name="bLiesHauptpoolObwohlDatenpool">damit Glob.UD Anzahl im Hauptpool steht (immer FALSE, wenn Aufruf aus AdminModul, sonst geht alles irgendwie kaputt)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function WerteRechtAus(ByVal bLiesHauptpoolObwohlDatenpool As Boolean) As Boolean

        Dim RC As Boolean = False, sRechte As String, uds As Integer, mbGehHauptpool As Boolean

        Const RECHT_UNTERBAUSTEINE = &H4 '& = Long

        Try
            ' On the mobile box the right is always denied.
            If Helper.IsRMMobilBox Then Return False

            uds = RECHT_UNTERBAUSTEINE
            mbGehHauptpool = bLiesHauptpoolObwohlDatenpool

            ' With False, the runtime decides on bit &H4. With True, the "Rechte" entry for the
            ' user's number is read from rechte.ini in the data path, and a missing or invalid
            ' entry counts as 0.
            If mbGehHauptpool = False Then
                If RARuntime.Instance.RAIsRecht(uds) Then
                    RC = True
                End If
            Else
                Dim RBen As String = RARuntime.Instance.RABenutzer.lNummer.ToString
                Dim RIni As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "rechte.ini"

                With RARuntime.Instance
                    sRechte = .RAGetProfile(RBen, "Rechte", String.Empty, RIni)
                    If .RACheckRechte(sRechte) Then 'Eintrag vorhanden
                        uds = .RAHVal(sRechte)
                    Else
                        uds = 0
                    End If
                End With

                ' Only bit &H4 counts. A parsed value of 6 grants the right (6 And 4 = 4); 3 does
                ' not.
                If (uds And RECHT_UNTERBAUSTEINE) <> 0 Then RC = True
            End If
        Catch ex As Exception
            ' Any error leaves RC False, so the right is denied.
            GenerateError("WerteRechtAus")
        End Try

        Return RC

    End Function


    'Bei Laden mit Datum+Zeit vergleichen, dann evtl. neu laden 


    ''' <summary>
    ''' Struktur.xml schreiben
    ''' </summary>
    ''' <remarks>von überall aus und auch der Watcher kann das machen</remarks>
    Private Sub SchreibeStruktur()

        ' Same rule as in the import: the flag marks the structure file change as this form's own.
        mbStrukturWirdAktualisiert = True
        clsDatenbank.PutStructureTable()

        mbStrukturWirdAktualisiert = False
        'auch der Watcher kann das machen
    End Sub

#Region "File-Watcher für Strukturdatei-Änderungsmitteilung eines anderen RAU da er sich auch aktualisiert"


    ''' <summary>
    '''  Meldung empfangen, dass die Datei (ext. Programm) geändert wurde
    '''    Anwender soll daraufhin manuelle Aktualisierung durchführen (sonst könnte es Überschreibung gegen.
    '''    sonstige Änderung an der Datei)
    '''    ENTWURF: Schaltfläche Neu Checken auf GUI und dann (!) Aktualisieren lassen
    ''' </summary>
    ''' <remarks>Feature Nr.20432</remarks>
    Private Sub Watcher_StrukturdateiGeaendert() Handles myWatcher.StrukturdateiGeaendert

        '*** notwendig für delay für neue Checkungen
        '*** notwendig gegen ewige mehrfache Schleifen des Watchereventes
        Static dLastTimer As Double = -1
        Dim bProof As Boolean
        Dim dtStruktur2 As DateTime, s As String, dTimer As Double, dCache As Double

        bProof = False 'wenn selbst geschrieben dann immer Ingorieren.. sonst auch
        Const ksWaitTimer As Double = 6
        Const kiErrLevel As Integer = 256

        ' Starting at 6, above the 5-second limit, makes the check run at once when no own write
        ' has been recorded (dLastTimer = -1).
        dTimer = ksWaitTimer

        ' Own write: the time goes into dLastTimer, so events within the next 5 seconds are not
        ' reported as foreign.
        If mbStrukturWirdAktualisiert Then
            'verlängern, nächsten Verlängerungs-Timer setzen
            dLastTimer = Microsoft.VisualBasic.Timer
            dtStruktur2 = dtStruktur
            s = dtStruktur.ToString

            '20041021 - auch hier Prüfung..weil Pfad gewechselt.
            bProof = clsBackendXML.PruefeObGeaendertXML(dtStruktur2)

            If bProof Then
                'IST ZWAR nicht die Info ob selbst oder anderer geschrieben.. 
                dtStruktur = dtStruktur2
                ' The old timestamp text s is replaced with the new one only when the caption
                ' contains "[".
                If Text.Contains("[") Then Text = Text.Replace(s, dtStruktur.ToString)
            End If

        ElseIf Not mbStrukturNichtAktuell Then
            If dLastTimer > 0 Then
                dCache = Microsoft.VisualBasic.Timer
                ' Microsoft.VisualBasic.Timer counts seconds since midnight. An own write at
                ' 36000.0 and an event at 36003.2 give 3.2, which is inside the window, so no
                ' check is made.
                dTimer = dCache - dLastTimer  '*** MicroErkennung neben Null ;)
            End If
            If dTimer > 5 Then '  o.K. diese Zeit war am nötigsten 20030130

                '20050510 Hier liegt der Kern, wieso die Vererbung und der Global.UD nicht stimmt, es wurden nicht alle 
                '         Triggerstrukturänderungen abgefangen....auch in Superdat die Zuordnungen zueinander
                '      so bleibt es dabei, daß der Global.UD-Bug in Superdat immer noch nicht vollständig abgefangen ist.
                dtStruktur2 = dtStruktur

                bProof = clsBackendXML.PruefeObGeaendertXML(dtStruktur2)

                If bProof Then
                    'anzeige in Messagebox
                    Helper.ZeigeRAMsgBox("Struktur wurde an einem anderen AP verändert.", True, "Information")
                    mbStrukturNichtAktuell = True
                    ' Cleared so that no delay window applies to the next event once the flag is
                    ' reset.
                    dLastTimer = -1
                End If

            Else
                ' The event came within 5 seconds of an own write. It is shown only when parameter
                ' 256 is active.
                If Helper.AufParameterAktiv(kiErrLevel) Then
                    Helper.ZeigeRAMsgBox("Event wird nochmal gefeuert.", True, "Information")
                End If
            End If

        End If

    End Sub

#End Region

#Region "Verborgene Knotenkonfiguration"

    Protected Structure MerkWerteNeu

        Friend AktWState As FormWindowState

        Friend bResizing As Boolean  'wird aktuell resized
        Friend iSplitDistV_Max As Integer
        Friend iSplitDistV_Norm As Integer
        Friend iSplitDistV_InsertMode As Integer
        Friend iSplitDistH_Max As Integer
        Friend iSplitDistH_Norm As Integer
        Friend iBreite As Integer
        Friend iHoehe As Integer

        Friend iSplitContainer2PanelMinSize As Integer

        Friend iReferenceHeightNorm As Integer 'siehe: FrmWindowState

    End Structure

#End Region

    Private Sub TextControl1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextControl1.Click
        TextControl1.Focus()
    End Sub

    Private Sub SplitContainer1_SizeChanged(sender As Object, e As EventArgs) Handles SplitContainer1.SizeChanged
        TraceSplitter1V("SplitCont1_SizeChanged", SplitContainer1.Height.ToString())

        mMerkwerte.bResizing = True
    End Sub

    Private Sub TreeView1_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeExpand

        ' While bBusy is set, the node expands without being filled.
        If bBusy Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("TV1_BeforeExpand", "IGNORE")
            Exit Sub
        End If

        Dim oNode As TreeNode = e.Node
        If oNode Is Nothing Then
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("TV1_BeforeExpand", "NOTHING!")
            Exit Sub
        End If
        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("TV1_BeforeExpand", oNode.Text)
        ' Fills only this level; subfolders are read when they are expanded.
        FillFolder(oNode)
    End Sub

#Region "Private functions"
    ''' <summary>
    ''' Tag holds -1 (empty entry), 0 (not read) or the child count. A Tag that is not an integer
    ''' shows the error and counts as 0, so the folder is read again.
    ''' </summary>
    Private Function GetFolderStatus(ByRef oNode As TreeNode) As Integer
        '-1:  Leereintrag
        ' 0:  nicht gelesen
        'ab1: Anzahl Einträge
        Dim n As Integer = 0
        If oNode.Tag IsNot Nothing Then
            Try
                n = CInt(oNode.Tag)
            Catch ex As Exception
                MsgBox(ex.Message, , "GetFolderStatus")
                If oXPTrace.RADebugFlag(4) Then oXPTrace.Monitor("GetFolderStatus", "NodeTag falsch", ex.Message)
                n = 0
            End Try

            If n = -1 Then
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetFolderStatus", "Leereintrag")
            Else
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetFolderStatus", "Einträge: " & n.ToString)
            End If
        Else
            If oXPTrace.RADebugFlag Then oXPTrace.Monitor("GetFolderStatus", "Tag is NOTHING!")
        End If

        Return n
    End Function

    Private Function ReadAndFill(ByRef oNode As TreeNode, ByVal bQuick As Boolean) As Integer
        Dim oDR() As DataRow
        Dim oDR0 As DataRow
        Dim IDString As String
        Dim IDIndex As Integer
        Dim nn As Integer = 0
        Dim oNode2 As TreeNode

        Try
            IDString = GetNameFiltered(oNode.Name)
            If IsNumeric(IDString) Then
                IDIndex = CInt(IDString)
                Try
                    oDR = clsDatenbank.GetEntries(IDIndex, oStructurTable)
                    ' An empty result is handled like a failed read and gets the placeholder node.
                    If oDR IsNot Nothing AndAlso oDR.Count = 0 Then
                        If oXPTrace.RADebugFlag(4) Then oXPTrace.Monitor("ReadAndFill", "Ordner ohne Einträge")
                        oDR = Nothing
                    End If
                Catch ex As Exception
                    If oXPTrace.RADebugFlag(4) Then oXPTrace.Monitor("ReadAndFill", "GetEntries", ex.Message)
                    oDR = Nothing
                End Try
            Else
                If oXPTrace.RADebugFlag(4) Then oXPTrace.Monitor("ReadAndFill", "ungültige ID: " & IDString)
                oDR = Nothing
            End If

            If oDR IsNot Nothing Then
                For Each oDR0 In oDR

                    ' Parameter 20784 slows filling by 100 ms per entry.
                    If Helper.AufParameterAktiv(20784) Then RARuntime.Instance.RABSleep(100)

                    oNode2 = AddNode(oNode, oDR0, oDR.Count, bQuick)

                    ' Quick mode fills each new subfolder recursively, so the whole subtree is
                    ' loaded at once.
                    If bQuick AndAlso oNode2 IsNot Nothing Then
                        FillFolder(oNode2, True)
                    End If
                Next
            Else
                Dim sName As String = String.Empty
                ' The placeholder key is EMPTY_ID plus the folder ID. For ID 0 or a non-numeric
                ' name the key stays empty.
                If IDIndex > 0 Then sName = EMPTY_ID & IDIndex.ToString
                oNode.Nodes.Add(sName, "Ordner hat keine Einträge", IMAGE_INFO, IMAGE_INFO)
            End If

            nn = oNode.Nodes.Count

            ' Tag becomes the child count including the placeholder. A folder without entries is
            ' therefore stored as 1 and is not read again.
            oNode.Tag = nn

        Catch ex As Exception
            If oXPTrace.RADebugFlag(4) Then oXPTrace.Monitor("ReadAndFill", "Fehler", ex.Message)
        End Try

        Return nn
    End Function


    ''' <summary>
    ''' Füllt einen Order mit Einträgen
    ''' </summary>
    ''' <param name="oNode"></param>
    ''' <param name="bQuick">flag: auch gleich alle Unterordner füllen? Macht nur Sinn, wenn oNode neu ist, also noch nicht gefüllt wurde</param>
    ''' <returns>Anzahl der neuen Nodes</returns>
    ''' <remarks></remarks>
    Private Function FillFolder(ByRef oNode As TreeNode, Optional ByVal bQuick As Boolean = False) As Integer
        'gibt die Anzahl der Einträge zurück
        Dim n As Integer = 0
        Dim oNode0 As TreeNode

        Try
            If oXPTrace.RADebugFlag(8) Then oXPTrace.Monitor("FillFolder", oNode.Text)
            n = GetFolderStatus(oNode)

            If n = -1 OrElse n = 0 Then 'nicht gelesen oder leer
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FillFolder", "lies Ordner")
                ' With -1 the existing children are cleared first; with 0 the folder is read
                ' without clearing.
                If n = -1 Then
                    oNode.Nodes.Clear()
                End If
                n = ReadAndFill(oNode, bQuick)
            Else 'Ordner ist schon gefüllt worden
                If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FillFolder", "bereits gelesen")
                If bQuick Then
                    ' n is the count stored at the last fill. The loop relies on Nodes still
                    ' holding at least n children, and an index error ends in the Catch.
                    For i As Integer = 0 To n - 1
                        oNode0 = oNode.Nodes(i)
                        If oXPTrace.RADebugFlag Then oXPTrace.Monitor("FillFolder", "Sonderprüfung:", oNode0.Text)
                        If IsFolderEntry(oNode0) Then
                            FillFolder(oNode0, True)
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            If oXPTrace.RADebugFlag(4) Then oXPTrace.Monitor("FillFolder", "Fehler", ex.Message)
        End Try

        If oXPTrace.RADebugFlag(16) Then oXPTrace.Monitor("FillFolder", "res = " & n.ToString)

        Return n

    End Function


#End Region

#Region "Klasse zu Speicherung Formularbuch-Name -> Datei-Name der FRX-Datei (über NODE()-Tag definiert"
    Private Class ListBoxItem


        Private sText As String 'interner Name (ID) des FrxForm/Formularbuch
        Private sID As String
        Private sDatei As String
        Private sZusatz As String 'Wird für Notare zum Maskenaufruf aus Formularbuch benötigt

        Public Sub New(ByVal sAnzeige As String, ByVal sValue As String, ByVal sDateiname As String, ByVal sZusatzaufruf As String)
            sText = sAnzeige
            sID = sValue
            sDatei = sDateiname
            sZusatz = sZusatzaufruf
        End Sub

        Public Property Zusatz() As String
            Get
                Return sZusatz
            End Get
            Set(ByVal Value As String)
                sZusatz = Value
            End Set
        End Property

        Public Property Dateiname() As String
            Get
                Return sDatei
            End Get
            Set(ByVal Value As String)
                sDatei = Value
            End Set
        End Property

        Public Property Text() As String
            Get
                Return sText
            End Get
            Set(ByVal Value As String)
                sText = Value
            End Set
        End Property

        Public Property ID() As String
            Get
                Return sID
            End Get
            Set(ByVal Value As String)
                sID = Value
            End Set
        End Property

        ''' <summary>
        ''' List controls display the name, not the ID or file name.
        ''' </summary>
        Public Overrides Function ToString() As String
            Return sText
        End Function

    End Class

#End Region

#Region "Enumeration Node Modes"

    Public Enum NODE_MODE As Short
        NORMAL = 1
        WITHOUT_ROOT = 2
    End Enum

#End Region

#Region "CenterFormEventHandler"

    Public Delegate Sub CenterFormEventHandler(ByVal sender As Object, ByVal e As CenterFormEventArgs)

#End Region

End Class


Public Class MyRenderer
    Inherits ToolStripProfessionalRenderer

    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As ToolStripItemRenderEventArgs)
        Dim myRec As New Rectangle(Point.Empty, e.Item.Size)
        Dim rBrush As Color
        ' Selected and unselected items both get white, so a selected item shows no highlight.
        rBrush = IIf(e.Item.Selected, Color.White, Color.White)

        Using myBrush As New SolidBrush(rBrush)
            e.Graphics.FillRectangle(myBrush, myRec)
        End Using

    End Sub

End Class


End Namespace
