Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.tvp.textauswahl.ui


Namespace textauswahl
''' <summary>
''' Opens the text selection window configured by caller type and source, remembers each user's last
''' tree node in Textauswahl.ini, and exposes the chosen texts through colTexte.
''' </summary>
Public Class clsTextauswahl

#Region "Properties"

    ''' <summary>
    ''' This list is replaced only when Show returns at least one text, so a cancelled call leaves
    ''' the previous result in place.
    ''' </summary>
    Protected myTexte As New List(Of String)
    Private myXDebug As XPTrace
    Protected iViewMode As TREEVIEW_MODE = TREEVIEW_MODE.TREEVIEW_NORMAL
    Protected iAufrufart As MODE_AUFRUFART = MODE_AUFRUFART.MODE_AUFRUFART_TEXTVERARBEITUNG
    Protected iAufrufSource As MODE_AUFRUF_SOURCE = MODE_AUFRUF_SOURCE.MODE_AUFRUF_SOURCE_KTV
    Protected sBenutzerTextDir As String = String.Empty
    Protected bDOCX As Boolean = False
    Protected bPrintable As Boolean = False
    Private sAufrufInstanz As String = String.Empty
    ''' <summary>
    ''' -1 is the starting value only; the setter stores absolute values, so after any assignment
    ''' this is never negative.
    ''' </summary>
    Protected iAltSetting As Integer = -1
    Private sOwnClass As String = String.Empty
    Private sAktenNr As String = String.Empty
    Private sHelpFile As String = String.Empty
    Protected sDateiname As String = Nothing
    ''' <summary>
    ''' Any value below 0 makes Show load the user's stored node instead.
    ''' </summary>
    Protected iNodeID As Integer = -1

    Public Property Dateiname() As String
        Get
            Return sDateiname
        End Get
        Set(ByVal Value As String)
            sDateiname = Value
        End Set
    End Property

    ''' <summary>
    ''' Aktenzeichen des Addons, 
    ''' wird zwischen den Aufrufen gehalten und
    ''' kann gesetzt werden, wenn Aufruf aus Addon kommt.
    ''' </summary>
    Public Property AktenNr() As String
        Get
            Return sAktenNr
        End Get
        Set(ByVal Value As String)
            ' In VB, comparing a string with Nothing treats Nothing as "", so both Nothing and ""
            ' end up as String.Empty here.
            If Value <> Nothing Then
                sAktenNr = Value
            Else
                sAktenNr = String.Empty
            End If
        End Set
    End Property

    ''' <summary>
    ''' Liste der ausgewählten Texte
    ''' </summary>
    Public ReadOnly Property colTexte() As List(Of String)
        Get
            Return myTexte
        End Get
    End Property

    ''' <summary>
    ''' Wird nur noch intern verwendet
    ''' </summary>
    <Obsolete("Wird nur noch intern verwendet")>
    Public ReadOnly Property bRechtZumAendern() As Boolean
        Get
            ' This always returns False.
            bRechtZumAendern = False
        End Get
    End Property

    ''' <summary>
    ''' Setzt das ALT-Setting der Textauswahl. 
    ''' Dieses wird zurückgesetzt wenn ein Text vollständig eingefügt wurde.
    ''' </summary>
    Public Property ALTSetting() As Integer
        Get
            ALTSetting = iAltSetting
        End Get
        Set(ByVal ALTSetztTemp As Integer)
            ' For example, -3 is stored as 3. Integer.MinValue has no positive counterpart, so
            ' Math.Abs throws OverflowException for it.
            iAltSetting = System.Math.Abs(ALTSetztTemp)
        End Set
    End Property

    ''' <summary>
    ''' Wird entweder beim Show ausgewertet um einen Knoten zu öffnen oder aber beim Hauptaufruf neu gesetzt, um den aktuellen struktur-
    ''' knoten zu übergeben bzw. mit -1 als Ergebnis den letzten Wert zu beziehen
    ''' </summary>
    Public Property NodeID() As Integer
        Get
            NodeID = iNodeID
        End Get
        Set(ByVal nodID As Integer)
            iNodeID = nodID
        End Set
    End Property

    Public Property Printable() As Boolean
        Get
            Printable = bPrintable
        End Get
        Set(ByVal DruckbarSetztTemp As Boolean)
            bPrintable = DruckbarSetztTemp
        End Set
    End Property

    ''' <summary>
    ''' DOCX wird gesetzt und data im Hauptprogramm genutzt wenn in den Einstellungen 
    ''' WW Schnittstelle gewählt wurde und Word in einer der unterstützten Versionen (2007+) verwendet wird.
    ''' </summary>
    Public Property DOCX() As Boolean
        Get
            DOCX = bDOCX
        End Get
        Set(ByVal DOCXSetzt As Boolean)
            bDOCX = DOCXSetzt
        End Set
    End Property

    Public Property Aufrufart() As MODE_AUFRUFART
        Get
            Aufrufart = iAufrufart
        End Get
        Set(ByVal AufrArtTemp As MODE_AUFRUFART)
            iAufrufart = AufrArtTemp
        End Set
    End Property

    Public Property AufrufSource() As MODE_AUFRUF_SOURCE
        Get
            AufrufSource = iAufrufSource
        End Get
        Set(ByVal AufrSourceTemp As MODE_AUFRUF_SOURCE)
            iAufrufSource = AufrSourceTemp
        End Set
    End Property

    Public Property TreeMode() As TREEVIEW_MODE
        Get
            TreeMode = iViewMode
        End Get
        Set(ByVal ViewTemp As TREEVIEW_MODE)
            iViewMode = ViewTemp
        End Set
    End Property

    Public Property BenutzerTextDir() As String
        Get
            Return sBenutzerTextDir
        End Get
        Set(ByVal Value As String)
            ' The value is stored after RAAddBackSlash, so reading it back can differ from the
            ' string passed in.
            sBenutzerTextDir = RARuntime.Instance.RAAddBackSlash(Value)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Konstruktor.
    ''' </summary>
    Sub New(ByVal sHelpDatei As String, Optional ByVal sAufrufer As String = Nothing)

        ' Me.ToString gives the full type name unless it is overridden. Taking the last segment
        ' turns "galvolin.tvp.textauswahl.clsTextauswahl" into "clsTextauswahl", and a subclass
        ' gets its own name. The result is used for tracing and is passed to the form.
        Dim stemp() As String = Split(Me.ToString, ".")
        sOwnClass = stemp(UBound(stemp))
        'Überschreiben der Konstruktor-Param :
        If Not sAufrufer Is Nothing Then
            sAufrufInstanz = sAufrufer
        End If
        myXDebug = New XPTrace(sOwnClass, XPtraceAssemblyDebug.DEBUG_CLS_FKTN)
        If myXDebug.RADebugFlag(XPtraceSysDebug.XPTRACESYSTEM) Then
            myXDebug.Monitor(sOwnClass & ".New", sAufrufInstanz)
        End If
        If Not sHelpDatei Is Nothing Then
            sHelpFile = sHelpDatei
        End If
    End Sub

#Region "Events"

    ''' <summary>
    ''' Eventklasse um das Hauptformular der Textverarbeitung in Bezug zum aufrufendem Programm zu zentrieren
    ''' </summary>
    Public Class OnCenterDialogEventArgs
        Inherits EventArgs
        Private oForm As Form
        Public ReadOnly Property Dialog() As Form
            Get
                Dialog = oForm
            End Get
        End Property
        Public Sub New(ByVal oDialog As Form)
            MyBase.New()
            oForm = oDialog
        End Sub
    End Class

    ''' <summary>
    ''' Delegate Methode für das zentrieren des Hauptformulars der Textverarbeitung in Bezug zum aufrufendem Form
    ''' </summary>
    Public Delegate Sub CenterParent(ByVal e As Object, ByVal oEvntArg As OnCenterDialogEventArgs)
    ''' <summary>
    ''' Event für das zentrieren des Hauptformulars der Textverarbeitung in Bezug zum aufrufendem Form;
    ''' eine Bereinigung von AddHandler ist selbst durchzuführen wenn der Vorgang abgeschlossen ist. 
    ''' (Gültig auch für Sub MultiEdit).
    ''' </summary>
    Public Event OnCenterDialog As CenterParent

#End Region

    ''' <summary>
    ''' Modus (Kurzbrief,EXE,Textverarbeitung,Automatischer Vollzug)
    ''' </summary>
    Enum MODE_AUFRUFART As Short
        MODE_AUFRUFART_KURZBRIEF
        MODE_AUFRUFART_EXE
        MODE_AUFRUFART_TEXTVERARBEITUNG
        MODE_AUFRUFART_AUTOMVOLLZUG
    End Enum

    ''' <summary>
    ''' Quelle des Modus (KTV, Word, EXE, LibreOffice)
    ''' </summary>
    Enum MODE_AUFRUF_SOURCE As Short
        MODE_AUFRUF__SOURCE_WORD
        MODE_AUFRUF_SOURCE_KTV
        MODE_AUFRUF_SOURCE_EXE
        MODE_AUFRUF_SOURCE_WORD_MIT_DATEINAME
        MODE_AUFRUF_SOURCE_LIBREOFFICE
    End Enum

    ''' <summary>
    ''' Art der Struktur ("Normal" mit Stammordnernamen, ohne , ...)
    ''' </summary>
    Enum TREEVIEW_MODE As Short
        TREEVIEW_NORMAL = 1
        TREEVIEW_WITHOUT_ROOT = 2
    End Enum

    ''' <summary>
    ''' Ueberprüft die Existenz einer XML-Struktur (erste Ebene)
    ''' </summary>
    Function IstKonvertiert() As Boolean
        ' This is True only when the database file returned by GetPfadDatenbank(False) exists.
        Dim bRU As Boolean

        'Testen auf XML-Struktur

        If RARuntime.Instance.RAFileExist(clsDatenbank.GetPfadDatenbank(False)) Then
            bRU = True
        End If
        Return bRU
    End Function
    ''' <summary>
    ''' Gibt InitBezeichnung der XML-Struktur der Datenbank zurück (erste Ebene)
    ''' </summary>
    ''' <returns>String Ebene1! Trennzeichne: ! Datei mit EFHB-Texten vorhanden ( strEbene!EFHB ja bzw strEbene!EFHB nein)</returns>
    Function GibObersteEbene(Optional bRM8 As Boolean = False) As String

        ' Stays empty if the database file is missing, unless bRM8 is set.
        Dim strEbene As String = String.Empty
        Dim strPfadEbene As String

        If bRM8 Then
            strEbene = clsDatenbank.rm8getFlexXML()
        Else
            strPfadEbene = clsDatenbank.GetPfadDatenbank(False)

            If RARuntime.Instance.RAFileExist(strPfadEbene) Then
                strEbene = clsDatenbank.GetFirstTree()

                strPfadEbene = clsDatenbank.GetPfadDatenbank(True)

                If RARuntime.Instance.RAFileExist(strPfadEbene) Then
                    ' The marker is appended directly after GetFirstTree's text, with no separator
                    ' added here, and ends with a carriage return.
                    strEbene = strEbene & "E-FHB ja" & vbCr
                Else
                    strEbene = strEbene & "E-FHB nein" & vbCr
                End If

            End If
        End If

        Return strEbene
    End Function

#Region "Show"

    ''' <summary>Hauptaufruf öffnen Fenster</summary>
    Function Show() As Integer
        ' The result is the number of chosen texts; 0 covers an abort or an empty selection.
        Show = 0

        If Not myXDebug Is Nothing Then
            If myXDebug.RADebugFlag(XPtraceSysDebug.XPTRACESYSTEM) Then
                myXDebug.Monitor(sOwnClass & ".Show", sAufrufInstanz)
            End If
        End If

        ' Len(Nothing) is 0, so a missing file name and an empty one both abort here, and no form
        ' is opened.
        If iAufrufSource = MODE_AUFRUF_SOURCE.MODE_AUFRUF_SOURCE_WORD_MIT_DATEINAME AndAlso Len(sDateiname) = 0 Then
            MsgBox("Abbruch: Es wurde kein Dateiname übergeben.", vbExclamation, "Textauswahl - Datei speichern")
        Else

            Using _fh As New frmTextauswahl(sOwnClass, Nothing)

                AddHandler _fh.OnCenterForm, AddressOf CenterForm

                ' This is raised before the form is configured or shown, so OnCenterDialog
                ' subscribers can position it first. With no subscriber, nothing happens.
                CenterDialogClick(_fh)
                'Hier Modusauswertung :
                If iViewMode = TREEVIEW_MODE.TREEVIEW_WITHOUT_ROOT Then
                    _fh.TreeViewMode = frmTextauswahl.NODE_MODE.WITHOUT_ROOT
                End If
                'wenn Modus EXE und WW7 Integration aktiv dann bDOCX
                If Aufrufart = MODE_AUFRUFART.MODE_AUFRUFART_EXE And AufrufSource = MODE_AUFRUF_SOURCE.MODE_AUFRUF_SOURCE_EXE Then
                    If Not bDOCX Then
                        If Not String.IsNullOrEmpty(RARuntime.Instance.RAPlatz.sWWSchnittstelle) Then
                            If CInt(Val(RARuntime.Instance.RAPlatz.sWWSchnittstelle)) > 0 Then
                                bDOCX = True
                            End If
                        End If
                    End If
                End If

                ' This must run after the DOCX decision above, because it copies bDOCX into
                ' WithDOCX.
                InitFormProperties(_fh)

                With _fh
                    .Datei = sDateiname
                    .ALTSetting = iAltSetting
                    ' An explicit node of 0 or higher takes priority; otherwise the user's stored
                    ' node is used, or an empty string if none was saved.
                    If iNodeID > -1 Then
                        .SelectedStructurID = iNodeID.ToString
                    Else
                        .SelectedStructurID = ManageLastNode(True)
                    End If

                    .AktenNr = sAktenNr

                    .Kurzbrief = iAufrufart = MODE_AUFRUFART.MODE_AUFRUFART_KURZBRIEF

                    .AutoVollzug = iAufrufart = MODE_AUFRUFART.MODE_AUFRUFART_AUTOMVOLLZUG

                    ' This is modal; everything below reads the form's state after it has closed.
                    .ShowDialog()

                    ' The file number is taken back from the form so it carries over to the next
                    ' call.
                    sAktenNr = .AktenNr
                    ' The current node is saved even when the window was cancelled.
                    ManageLastNode(False, .SelectedStructurID)

                    Show = .GewaehlteTexte.Count

                    If Show > 0 Then
                        myTexte = .GewaehlteTexte
                    End If
                End With
                ' The handler is removed before Using disposes the form.
                RemoveHandler _fh.OnCenterForm, AddressOf CenterForm
            End Using
        End If
        If Not myXDebug Is Nothing Then
            If myXDebug.RADebugFlag(XPtraceSysDebug.XPTRACEASSEMBLYQUICKWATCH) Then
                myXDebug.Monitor(sOwnClass & ".Show", sAufrufInstanz, "Result: " & Show.ToString)
            End If
        End If
    End Function

    ''' <summary>
    ''' Forwards the form's own centering request to OnCenterDialog subscribers.
    ''' </summary>
    Protected Sub CenterForm(ByVal sender As Object, ByVal e As CenterFormEventArgs)
        CenterDialogClick(e.Dialog)
    End Sub

    ''' <summary>
    ''' Struktur-Suchknoten speichern bzw. auslesen, wenn noch kein Textvorschlag vorlag
    ''' </summary>
    Private Function ManageLastNode(ByVal bLesen As Boolean, Optional ByVal sStructID As String = "") As String

        ' Entries go in a section named after the user number under the key NodeStructurID, so
        ' each user keeps their own last node.
        Dim sIniPath As String = clsBackendXML.GetINIpfad("Textauswahl.ini")
        If bLesen Then
            Return RARuntime.Instance.RAGetProfile(RARuntime.Instance.RABenutzer.lNummer.ToString, "NodeStructurID", String.Empty, sIniPath)
        Else
            Helper.SetIniEntryFromFile(RARuntime.Instance.RABenutzer.lNummer.ToString, "NodeStructurID", sStructID, sIniPath)
            Return sStructID
        End If
    End Function

    ''' <summary>
    ''' Setzt Modi im frmTextauswahl
    ''' </summary>
    Private Sub InitFormProperties(ByVal myfrmTextauswahl As frmTextauswahl)

        'Modus setzen
        With myfrmTextauswahl
            .WithDOCX = bDOCX
            .Printable = bPrintable
            ' Every case sets all four flags, so no flag keeps an earlier value. Note that
            ' WORD_MIT_DATEINAME runs the form with the EXE flag.
            Select Case iAufrufSource
                Case MODE_AUFRUF_SOURCE.MODE_AUFRUF__SOURCE_WORD
                    .Word = True
                    .KTV = False
                    .EXE = False
                    .LibreOffice = False
                Case MODE_AUFRUF_SOURCE.MODE_AUFRUF_SOURCE_EXE
                    .Word = False
                    .EXE = True
                    .KTV = False
                    .LibreOffice = False
                Case MODE_AUFRUF_SOURCE.MODE_AUFRUF_SOURCE_KTV
                    .KTV = True
                    .EXE = False
                    .Word = False
                    .LibreOffice = False
                Case MODE_AUFRUF_SOURCE.MODE_AUFRUF_SOURCE_LIBREOFFICE
                    .KTV = False
                    .EXE = False
                    .Word = False
                    .LibreOffice = True
                Case MODE_AUFRUF_SOURCE.MODE_AUFRUF_SOURCE_WORD_MIT_DATEINAME
                    .KTV = False
                    .LibreOffice = False
                    .Word = False
                    .EXE = True

            End Select

            .Kurzbrief = iAufrufart = MODE_AUFRUFART.MODE_AUFRUFART_KURZBRIEF

        End With
    End Sub

#End Region


    ''' <summary>
    ''' Zentrieren des Hauptformulars der Textverarbeitung in Bezug zum aufrufendem Formular
    ''' </summary>
    ''' <param name="oForm">Das Objekt das mit Dialog aufgerufen (frmTextauswahl)</param>
    Private Sub CenterDialogClick(ByVal oForm As Form)
        ' If no handler is attached, raising the event does nothing.
        RaiseEvent OnCenterDialog(Me, New OnCenterDialogEventArgs(oForm))
    End Sub

End Class
End Namespace
