Imports System.IO
Imports System.ComponentModel

Namespace ui
'----------------------------------------------------------------------------
' Klasse WDMVariables
' Die Klasse ist u.a. dazu gedacht, Instanzen der Klasse frmFe und Formulare zu öffnen und zu laden.
' so hat man die Möglichkeit, sich eine Variablenliste z.B. aus Formularen generieren zu lassen.
'----------------------------------------------------------------------------
''' <remarks>
''' In der Klasse sind Methoden enthalten, die es ermöglichen 
''' Variablen aus Varpools bzw. Masken anzuzeigen.
''' (Vorsicht: Einige Methoden haben zur Zeit noch keine Funktion).
''' Die Eigenschaft WDM (Typ WDMClass) erlaubt die Definition eines zu verwaltenden
''' WDM-Objektes.
''' Um zu sehen, welche Variablen eine Maske verwendet, gibt es die Methode
''' <c>ShowMasken</c>
''' Mit der Methode
''' <c>SelectedVar</c>
''' kann man eine bestimmte Variable sichtbar machen.
''' Man muss nur übergeben, wie die Variable heißt und in welchem Tab die Variable erscheinen sollte.
''' 
''' </remarks>
''' <example>
''' Beispiele zur Benutzung der Klasse können wie folgt aussehen:
''' <c>
'''    m_oWDMManager.Initialize()
'''    m_oWDMManager.SelectedVar("NO$", 2)
'''    With m_oWDMManager
'''      .WDM = m_WDM
'''      .ShowMasken(m_WDM.Masken(m_iActiveMaskenID))
'''    End With
''' </c>
''' </example>
''' ----------------------------------------------------------------------------
Public Class WDMVariables
  Inherits System.Windows.Forms.UserControl
  Private m_bInitialized As Boolean
  Private m_bInitializeResult As Boolean
  Private WithEvents mWDM As WDMClass
  Private mbNewVar As Boolean
  Private m_FE As frmFE
  ''' <summary>
  ''' Holds the tab index returned by AddTab. It stays 0 until Initialize adds the tab.
  ''' </summary>
  Private VARS_USER As Integer ' Index des Pools "Benutzer"
  Private m_lMaskeID As Int32

  Public Delegate Sub OnInsertVarEventHandler(ByVal sender As Object, ByVal e As WDMVariablesEventArgs)
  Public Delegate Sub OnMaskChangedEventHandler(ByVal sender As Object, ByVal e As WDMVariablesEventArgs)
  Public Delegate Sub OnPoolChangedEventHandler(ByVal sender As Object, ByVal e As WDMVariablesEventArgs)
  Public Delegate Sub OnPrintVarListHandler(ByVal sender As Object, ByVal e As System.EventArgs)
  Public Delegate Sub OnVarGotGocusEventHandler(ByVal sender As Object, ByVal e As WDMVariablesEventArgs)

  Public Event OnVarGotFocus As OnVarGotGocusEventHandler
  Public Event OnInsertVar As OnInsertVarEventHandler
  Public Event OnPoolChanged As OnPoolChangedEventHandler
  Public Event OnMaskChanged As OnMaskChangedEventHandler
  Public Event OnPrintVarList As OnPrintVarListHandler

  ''' <summary>
  ''' EventArgs für eventuelle Ereignisse der Klasse.
  ''' </summary>
  ''' <remarks>
  ''' Argumente werden für die Initialisierung von Objekten erstellt.
  ''' </remarks>
  Public Class WDMVariablesEventArgs
    Inherits System.EventArgs
    Private sVarName As String
    Private sVarBeschreibung As String
    Private iVarType As WDMDatenClass.VARTYPES
    Private iPoolID As Integer
    Private iMaskeID As Integer

    Public ReadOnly Property VarName() As String
      Get
        Return sVarName
      End Get
    End Property

    Public ReadOnly Property VarBeschreibung() As String
      Get
        Return sVarBeschreibung
      End Get
    End Property

    Public ReadOnly Property VarType() As WDMDatenClass.VARTYPES
      Get
        Return iVarType
      End Get
    End Property

    Public ReadOnly Property PoolID() As Integer 'Int32 ID des Pools
      Get
        Return iPoolID
      End Get
    End Property
    Public ReadOnly Property MaskeID() As Int32 ' ID der Maske
      Get
        Return iMaskeID
      End Get
    End Property

    ''' <summary>
    ''' Klassenkonstruktor
    ''' </summary>
    ''' <param name="PoolID">ID des Pools.</param>
    ''' <param name="MaskeID">ID der Maske.</param>
    ''' <example>
    '''  Für die Verwendung der Klasse:
    '''    <c>
    '''      dim objVarGotFocusEventArgs as WDMVariables.WDMVariablesEventArgs = new WDMVariables.WDMVariablesEventArgs(ID von Pool,ID von Maske)
    '''    </c>
    ''' </example>
    Public Sub New(ByVal PoolID As Integer, ByVal MaskeID As Integer)
      MyBase.New()
      iPoolID = PoolID
      iMaskeID = MaskeID
      ' Pool and mask events carry no variable, so the name and description stay Nothing and the
      ' type stays VAR_UNDEFINED.
      iVarType = WDMDatenClass.VARTYPES.VAR_UNDEFINED
      sVarName = Nothing
      sVarBeschreibung = Nothing
    End Sub

    Public Sub New(ByVal VarName As String, ByVal VarBeschreibung As String)
      MyBase.New()
      sVarName = VarName
      sVarBeschreibung = VarBeschreibung
      ' -1 marks pool and mask as not applicable for variable-based events.
      iPoolID = -1
      iMaskeID = -1
      iVarType = WDMDatenClass.VARTYPES.VAR_UNDEFINED
    End Sub

    Public Sub New(ByVal VarName As String, ByVal VarBeschreibung As String, ByVal VarType As WDMDatenClass.VARTYPES)
      MyBase.New()
      sVarName = VarName
      sVarBeschreibung = VarBeschreibung
      iVarType = VarType
      iMaskeID = -1
      iPoolID = -1
    End Sub
  End Class


  ''' <summary>
  ''' The white background is set after InitializeComponent so it overrides the Control colour set
  ''' by the designer.
  ''' </summary>
  Public Sub New()
    MyBase.New()
    InitializeComponent()
    Me.WdmVars1.BackColor = Color.White
    Me.BackColor = Color.White
  End Sub


  Private Sub mWDM_QueryDeleteVar(sVarName As String, bInMaske As Boolean, lMaskenCnt As Long, lRecordCnt As Long, ByVal Cancel As Boolean)
    ' A name of at least 4 characters that starts with "RA" and has "$" as its fourth character
    ' gets no prompt at all.
    If Len(sVarName) >= 4 AndAlso (sVarName.StartsWith("RA") And Mid(sVarName, 4, 1) = "$") Then
    Else
      If bInMaske Then
        Dim ePar As Microsoft.VisualBasic.MsgBoxResult = galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx("Die Variable '" & sVarName & "' soll aus der Datenbank gelöscht werden." & vbCrLf & _
                                                      "Diese Variable wird " & IIf(lMaskenCnt, "noch in " & CStr(lMaskenCnt) & " Masken", "in keiner weiteren Maske").ToString & " benutzt." & vbCrLf & _
                                                      IIf(lRecordCnt, "Zu dieser Variablen sind in " & CStr(lRecordCnt) & " Datensätzen Daten gespeichert.", "Zu dieser Variablen sind keine Daten gespeichert.").ToString & vbCrLf & vbCrLf & _
                                                      "Soll die Variable aus dieser Maske gelöscht werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "", "", 0)
        If ePar = MsgBoxResult.No Then
          Cancel = True
        End If
      Else
        ' A nonzero mask count counts as True. Outside a mask, a variable still used by other
        ' masks is refused without a question.
        If lMaskenCnt Then
          MsgBox("Die Variable '" & sVarName & "' soll aus der Datenbank gelöscht werden." & vbCrLf & _
                 "Sie wird jedoch noch in " & CStr(lMaskenCnt) & " Masken benutzt und kann daher nicht gelöscht werden. Entfernen Sie erst alle Verweise auf diese Variable in den entsprechenden Masken." & vbCrLf & _
                 "Die Variable wird nicht gelöscht.", MsgBoxStyle.Information)
          Cancel = True
        Else
          Dim ePar As Microsoft.VisualBasic.MsgBoxResult = galvolin.common.ramain.RARuntime.Instance.RAMsgBoxEx("Die Variable '" & sVarName & "' soll aus der Datenbank gelöscht werden." & vbCrLf & _
                                                        IIf(lRecordCnt, "Zu dieser Variablen sind in " & CStr(lRecordCnt) & " Datensätzen Daten gespeichert.", "Zu dieser Variablen sind keine Daten gespeichert.").ToString & vbCrLf & vbCrLf & _
                                                        "Soll die Variable aus der Datenbank gelöscht werden?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "", "", 0)
          If ePar = MsgBoxResult.No Then
            Cancel = True
          End If
        End If
      End If
    End If
  End Sub

  Private Sub WDMVars_BeforeFillPoolMaskTree(sender As System.Object, e As WDMVars.WDMVarsEventArgs) Handles WdmVars1.OnBeforeFillPoolMaskTree
    Dim I As Integer
    Dim iPos As Integer ' Find "<"
    Dim iPos2 As Integer 'Find ">"
    Dim sVarname As String
    Dim sMText As String
    Dim WDMDatenVar As WDMDatenClass
    Dim MaskenID As Int32 = e.MaskenID

    Dim Maske As WDMMaskenClass
    Dim oTrace As New galvolin.common.xptrace.XPTrace("WDMVariables", galvolin.common.contracts.XPtraceAssemblyDebug.XPTraceAssWDM)

    If oTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPTraceDetailed) Then oTrace.Monitor("BeforeFillPoolMaskTree", "e.MaskenID = " & MaskenID.ToString)
    ' OnMaskChanged is raised for every fill, including MaskenID -1. The pool ID is always passed
    ' as -1 here.
    RaiseEvent OnMaskChanged(Me, New WDMVariablesEventArgs(-1, MaskenID))
    If MaskenID <> -1 Then
      Try
        ' Used is cleared on every variable before any marking, so marks from the previously shown
        ' mask do not carry over. The form branch relies on this because AnalyseFormularContent
        ' counts only variables that are not yet Used.
        For Each WDMDatenVar In mWDM.Daten.Values
          WDMDatenVar.Used = False
        Next
        ' m_lMaskeID changes only for a real mask ID. After an event with -1 it keeps the last
        ' mask, and AnalyseFormularContent and MarkUsedVars read it.
        m_lMaskeID = MaskenID
        Maske = mWDM.Masken(MaskenID)
        If oTrace.RADebugFlag Then oTrace.Monitor("BeforeFillPoolMaskTree", "Maske.IsText = " & Maske.IsText.ToString)
        If Maske.IsText() Then
          For Each WDMDatenVar In mWDM.Daten.Values
            WDMDatenVar.Used = False
          Next
          sMText = mWDM.MaskenText(MaskenID)
          I = 0
          Do
            iPos = InStr(I + 1, sMText, "<")
            If iPos = 0 Then Exit Do
            iPos2 = InStr(iPos + 1, sMText, ">")
            ' Each "<...>" span is read as a variable name, trimmed and uppercased. For "Hallo
            ' <name$> x", iPos is 7 and iPos2 is 13, so Mid(sMText, 8, 5) gives "name$" and the
            ' lookup key is "NAME$". Names of the form RA?$ go back to their original case and
            ' trimmed text.
            sVarname = UCase$(Trim(Mid(sMText, iPos + 1, iPos2 - iPos - 1)))
            If Strings.Left(sVarname, 2) = "RA" AndAlso Mid(sVarname, 4, 1) = "$" Then
              sVarname = Trim(Mid(sMText, iPos + 1, iPos2 - iPos - 1))
            End If
            If mWDM.Daten.ContainsKey(sVarname) Then
              WDMDatenVar = mWDM.Daten(sVarname)
              If Not WDMDatenVar Is Nothing Then
                WDMDatenVar.Used = True
              End If
            End If
            ' The search resumes after the closing ">", so each "<...>" span is read once. Text
            ' between spans is never taken as a name.
            I = iPos2
          Loop
        Else ' ist Formular
          ' A form mask is analysed only while BE_Lib.AufParameterAktiv(20428) is true. Otherwise
          ' no variable is marked Used for a form.
          If BE_Lib.AufParameterAktiv(20428) Then
            AnalyseFormularContent(oTrace)
          End If
        End If
      Catch
        ' Any exception ends the marking early and is reported through GenerateError with
        ' Err.Number. Some Used flags may already be set by then.
        BE_Lib.GenerateError(Err.Number, "WDMVars_BeforeFillPoolMaskTree")
      End Try
      Maske = Nothing
    End If
    If oTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPTraceRoutineEndDetailed) Then oTrace.Monitor("BeforeFillPoolMaskTree")
  End Sub

  Private Function AnalyseFormularContent(ByRef oTrace As galvolin.common.xptrace.XPTrace) As Integer
    Dim iRet As Integer
    Dim CurrentPoolId As Integer
    Dim CurrentFormID As Integer
    Dim FormKey As String
    Dim chFormContent As String
    Dim FullFilePath As String
    Dim chFormPath As String
    Dim diFormInfo As DirectoryInfo
    Dim aFileInfos() As FileInfo = Nothing
    Dim aFormContents() As String
    Dim oneStringArrayItem As String
    Dim chVarName As String
    Dim VarFound As Integer
    Dim WDMDaten As WDMDatenClass

    If oTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPTraceDetailed) Then oTrace.Monitor("AnalyseFormularContent")
    chFormPath = galvolin.common.ramain.RARuntime.Instance.RAAddBackSlash(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath) & "ims\frm\"
    CurrentPoolId = mWDM.Daten.PoolID
    chFormContent = mWDM.MaskenText(m_lMaskeID)
    ' For a form mask the mask text holds the numeric form ID. Non-numeric text returns -1 and
    ' reads no file.
    If IsNumeric(chFormContent) Then
      CurrentFormID = CInt(chFormContent)
    Else
      If oTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPTraceRoutineEndDetailed) Then oTrace.Monitor("AnalyseFormularContent", "Maske nicht definiert!")
      iRet = -1
      Return iRet
    End If
    VarFound = 0
    ' Both IDs are padded to four digits. For example, pool 12 and form 345 give "00120345".
    FormKey = CurrentPoolId.ToString("0000") & CurrentFormID.ToString("0000")
    If oTrace.RADebugFlag Then oTrace.Monitor("AnalyseFormularContent", "Formulare: " & FormKey)
    diFormInfo = New DirectoryInfo(chFormPath)
    If diFormInfo.Exists Then
      If oTrace.RADebugFlag Then oTrace.Monitor("AnalyseFormularContent", "Path: " & chFormPath)
      ' This matches files such as "00120345.#01" in the pool's ims\frm folder. If the folder is
      ' missing, aFileInfos stays Nothing and 0 is returned.
      aFileInfos = diFormInfo.GetFiles(FormKey & ".#0*")
    Else
      If oTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPTraceErrors) Then oTrace.Monitor("AnalyseFormularContent", chFormPath & " not found!")
    End If
    If Not aFileInfos Is Nothing Then
      For Each myFileinfo As FileInfo In aFileInfos
        FullFilePath = myFileinfo.FullName
        If oTrace.RADebugFlag Then oTrace.Monitor("AnalyseFormularContent", "next: " & myFileinfo.Name)
        Try
          ' Files are read with the system ANSI code page. A file that cannot be read is skipped
          ' and the next one is tried.
          aFormContents = System.IO.File.ReadAllLines(FullFilePath, System.Text.Encoding.Default)
        Catch ex As Exception
          If oTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPTraceErrors) Then oTrace.Monitor("AnalyseFormularContent", "ReadAllLines", ex.Message)
          aFormContents = Nothing
        End Try
        If Not aFormContents Is Nothing Then
          For Each oneStringArrayItem In aFormContents
            If oneStringArrayItem.StartsWith("VarName=") Then
              ' Substring(8) drops the 8-character "VarName=" prefix. Here RA?$ names stay
              ' uppercased, unlike in the text-mask parsing.
              chVarName = oneStringArrayItem.Substring(8).ToUpper.Trim
              If (chVarName.StartsWith("!")) Then
                chVarName = chVarName.Substring(1)
              End If
              ' Names starting with RAA$ or RAW$ are never marked from a form.
              If Not chVarName.StartsWith("RAA$") AndAlso Not chVarName.StartsWith("RAW$") Then
                If mWDM.Daten.ContainsKey(chVarName) Then
                  WDMDaten = mWDM.Daten(chVarName)
                  If Not WDMDaten Is Nothing Then
                    ' Counting only variables not yet Used makes a name that appears in several
                    ' lines or files count once. The return value is the number of distinct
                    ' variables found.
                    If Not WDMDaten.Used Then
                      WDMDaten.Used = True
                      VarFound += 1
                    End If
                  End If
                End If
              End If
            End If
          Next
        End If
      Next
    End If
    If oTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.XPTraceRoutineEndDetailed) Then oTrace.Monitor("AnalyseFormularContent", "Vars found: " & VarFound.ToString)
    Return VarFound
  End Function

  Private Sub WMMVars_InsertVar(ByVal VarName As String, _
         ByVal VarType As WDMDatenClass.VARTYPES, ByVal VarBeschreibung As String)
    RaiseEvent OnInsertVar(Me, New WDMVariablesEventArgs(VarName, VarBeschreibung, VarType))
  End Sub

  Private Sub WDMVars_NewVar(ByRef Cancel As Boolean, _
         ByVal VarName As String, ByVal VarBeschreibung As String)
    ' An existing name cancels the new variable. Otherwise mbNewVar records that a new one is
    ' being added.
    If mWDM.Daten.ContainsKey(VarName) Then
      MsgBox("Die Variable " & VarName & " existiert schon.")
      Cancel = True
    Else
      mbNewVar = True
    End If
  End Sub

  Public Sub ClearMasken()
    WdmVars1.ClearMasken()
  End Sub

#Region "Properties und Methoden"

  ''' <summary>
  '''  Soll das WDM-Object mit dem gearbeitet werden soll.
  ''' </summary>
  ''' <value>Eine initialisierte Instanz der WDM-Klasse </value>
  ''' <remarks>
  ''' Nach dem Zuweisen des WDM-Objekts steht die Funktionalität der Klasse voll zur Verfügung.
  ''' </remarks>
  ''' <example>
  ''' <c>
  '''  m_oWDMManager.WDM = m_WDM
  ''' </c>
  ''' </example>
  Public Property WDM() As WDMClass
    Set(ByVal Value As WDMClass)
      ' WDM can be assigned only once, and a second assignment throws even if it is the same
      ' object. Assigning Nothing first leaves the property still assignable.
      If mWDM Is Nothing Then
        mWDM = Value
        ' The same WDMClass instance is handed to WdmVars1, so both controls work on one Daten
        ' collection.
        WdmVars1.WDM = Value
      Else
        Throw New Exception("WDM-Variable wurde bereits gesetzt, Änderungen sind nicht mehr möglich.")
      End If
    End Set
    Get
      Return mWDM
    End Get
  End Property

  ''' <summary>
  ''' Suchart in der WDMVariables Komponente einstellen 
  ''' </summary>
  <CategoryAttribute("galvolin.bu.wdm.ui"), DefaultValue(3)>
  <Browsable(True)>
  Public Property Suche() As galvolin.bu.wdm.WDMClass.EnumSuche
    Get
      Suche = WdmVars1.Suche
    End Get
    Set(ByVal Value As galvolin.bu.wdm.WDMClass.EnumSuche)
      WdmVars1.Suche = Value
    End Set
  End Property

  ''' <summary>
  ''' Liefert alle Variablen eines Pools.
  ''' </summary>
  ''' <param name="PoolID">ID des Pools</param>
  Public Function GetWDMVars(ByVal PoolID As Integer) As List(Of WDMDatenClass)
    Dim lstVars As New List(Of WDMDatenClass)
    If Not mWDM Is Nothing Then
      ' The list is filled from mWDM.Daten after GetDaten, so it shows whatever GetDaten leaves
      ' there. This is the same collection the mask marking changes. Without a WDM the result is
      ' an empty list.
      mWDM.GetDaten(PoolID, "")
      For Each oWDMDaten As WDMDatenClass In mWDM.Daten.Values
        lstVars.Add(oWDMDaten)
      Next
    End If
    Return lstVars
  End Function

  ''' <summary>
  ''' Ermöglicht das Selektieren und Anzeigen einer bestimmten Variablen.
  ''' </summary>
  ''' <param name="sVarName">Variablenname der angezeigt werden soll.</param>
  ''' <param name="TabNr">In welcher Reiterkarte die Variable anzeigen.</param>
  ''' <remarks>
  ''' Damit man eine bestimmte Variable auswählen und anzeigen kann, muss man den Name 
  ''' der Variable als Parameter übergeben. Als zweiter Parameter gibt man an, in welcher 
  ''' Reiterkarte die Variable erscheinen sollte. 
  ''' </remarks>
  '''<example>
  '''  Mit diesem Beispiel wird die Variable "No$" im zweiten Tab angezeigt.
  '''  <c>
  '''   m_oWDMManager.SelectedVar("NO$", 2)
  '''  </c>
  '''</example>
  Public Sub SelectedVar(ByVal sVarName As String, _
                                 Optional ByVal TabNr As Integer = -1)
    WdmVars1.SelectVar(sVarName, TabNr)
  End Sub

  ''' <summary>
  ''' Ermöglicht das Hinzufügen einer Maske um die Variablen aus der Maske zu erhalten
  ''' </summary>
  ''' <param name="Maske">Objekt vom Typ WDMMaskenClass</param>
  ''' <remarks>
  ''' Mit der Methode kann man weitere Masken hinzufügen. 
  ''' Wichtig zu beachten ist, dass die mittels Add-Methode hinzugefügte Maske 
  ''' nur dann sichtbar wird, wenn man auch tatsächlich einen Tabulator mit dem entsprechenden PoolID gewählt hat.
  ''' </remarks>
  '''<example>
  '''  Das Beachten der Umstände im nachfolgenden Beispiel zu realisieren bedeutet folgendes:
  '''  <c>
  '''     WDMVARS.Add(WDMMaske)
  ''' </c>
  ''' </example>
  Public Sub Add(ByVal Maske As WDMMaskenClass)
    ' A Nothing mask is ignored.
    If Not Maske Is Nothing Then
      WdmVars1.AddMasken(Maske.MaskenId, Maske.PoolId)
    End If
  End Sub

  ''' <summary>
  ''' Methode zur Initialisierung der Instanz WDMVariables.
  ''' </summary>
  ''' <returns>
  ''' Es wird ein boolean zurückgeliefert. 
  ''' </returns>
  ''' <remarks>
  ''' Bevor die Instanz weiter benutzt werden kann, muss man diese Methode aufrufen.
  ''' <c>Bei Ausführung der Methode werden folgende Aktionen ausgelöst:</c>
  '''  <list type="bullet">
  '''    <item><description>Anlegen der Reiterkarte für die benutzerdefinierten Variablen</description></item>
  '''    <item><description>Hinzufügen der Aktenvariablen.</description></item>
  '''  </list>
  ''' </remarks>
  ''' <example>
  ''' <c>
  '''     m_oWDMManager.Initialize()
  ''' </c>
  '''  </example>
  Public Function Initialize() As Boolean
    Dim Cursor As Windows.Forms.Cursor
    Dim bInit As Boolean
    bInit = False

    ' Repeat calls return the first result without adding tabs again. m_bInitialized is set only
    ' at the end, so an exception lets a later call run the setup again.
    If m_bInitialized = True Then
      Initialize = m_bInitializeResult
      Exit Function
    End If

    Cursor = Me.Cursor
    Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
    With WdmVars1
      ' In VarTypeChangeMode no "Benutzer" tab is added and VARS_USER stays 0.
      If (.VarTypeChangeMode = False) Then
        VARS_USER = .AddTab("Benutzer", True, "", _
          "Bitte wählen Sie aus den benutzerdefinierten Variablen diejenige aus, die Sie in die Maske einfügen möchten.", True, True, False)
        AddAktenVars(WdmVars1)
      End If
    End With
    Me.Cursor = Cursor
    m_bInitializeResult = True
    bInit = True

    m_bInitialized = True
    ' Once the setup completes, the result is always True.
    Initialize = bInit
  End Function

  ''' <summary>
  ''' Methode, die es ermöglicht, schnell und ohne großen Aufwand alle benutzten Variablen einer Maske anzuzeigen.
  ''' </summary>
  ''' <param name="Maske">Objekt vom Typ WDMMaskenClass</param>
  ''' <example>
  ''' Mit diesem Beispiel wird die Maske im verwendeten VarPool angezeigt.
  ''' <c>
  '''      m_oWDMManager.ShowMasken(m_oWDMManager.WDM.Masken(m_iActiveMaskenID))
  '''    </c>
  ''' </example>
  Public Sub ShowMasken(ByVal Maske As WDMMaskenClass)
    If Not Maske Is Nothing Then
      WdmVars1.ShowMasken(Maske.MaskenId, Maske.PoolId)
    Else
      ' Nothing is passed on as mask and pool -1.
      WdmVars1.ShowMasken(-1, -1)
    End If
  End Sub

#End Region

#Region "WDMVars-Events"
  Private Sub WdmVars1_OnInserVar(sender As System.Object, e As WDMVars.WDMVarsEventArgs) Handles WdmVars1.OnInserVar
    ' VarBezeichnung from WdmVars1 is passed on as VarBeschreibung.
    RaiseEvent OnInsertVar(Me, New WDMVariablesEventArgs(e.VarName, e.VarBezeichnung, e.VarType))
  End Sub

  Private Sub WdmVars1_OnPoolChanged(sender As System.Object, e As WDMVars.WDMVarsEventArgs) Handles WdmVars1.OnPoolChanged
    RaiseEvent OnPoolChanged(Me, New WDMVariablesEventArgs(e.PoolID, e.MaskenID))
  End Sub

  Private Sub WdmVars1_OnPrintVarList(sender As System.Object, e As System.EventArgs) Handles WdmVars1.OnPrintVarList
    ' The sender from WdmVars1 is passed on unchanged instead of Me.
    RaiseEvent OnPrintVarList(sender, e)
  End Sub

  Private Sub WdmVars1_OnVarGotFocus(sender As System.Object, e As WDMVars.WDMVarsEventArgs) Handles WdmVars1.OnVarGotFocus
    RaiseEvent OnVarGotFocus(Me, New WDMVariablesEventArgs(e.VarName, e.VarBezeichnung, e.VarType))
  End Sub

  ''' <summary>
  ''' Every OnVars event re-marks the used variables of the current mask in WdmVars1.
  ''' </summary>
  Private Sub WDMVars_Vars(sender As System.Object, e As WDMVars.WDMVarsEventArgs) Handles WdmVars1.OnVars
    MarkUsedVars()
  End Sub


  Private Sub MarkUsedVars()
    ' alle jemals markierten Vars zurücksetzen
    If m_lMaskeID <> -1 Then
      If mWDM.Masken(m_lMaskeID).IsText Then
        WdmVars1.ResetMarkedVars()
        Dim iPos, iPos2 As Integer '(Find "<", Find ">")
        Dim sVarname As String
        Dim sMText As String
        sMText = WDM.MaskenText(m_lMaskeID)
        Dim I As Integer = 0
        Do
          iPos = InStr(I + 1, sMText, "<")
          If iPos = 0 Then Exit Do
          iPos2 = InStr(iPos + 1, sMText, ">")
          sVarname = UCase$(Trim(Mid(sMText, iPos + 1, iPos2 - iPos - 1)))
          ' And evaluates both sides, which is harmless here because Left and Mid return "" for
          ' short names instead of throwing.
          If Strings.Left(sVarname, 2) = "RA" And Mid(sVarname, 4, 1) = "$" Then
            sVarname = Trim(Mid(sMText, iPos + 1, iPos2 - iPos - 1))
          End If
          If mWDM.Daten.ContainsKey(sVarname) Then
            If Not mWDM.Daten.Item(sVarname) Is Nothing Then
              WdmVars1.MarkVar(sVarname, True, 0)
            End If
          End If
          I = iPos2
        Loop
      Else ' ist Formular
        WdmVars1.ResetMarkedVars()
        ' For a form mask only the marks are cleared and none are set. One frmFE is created on
        ' first use and kept in m_FE.
        If m_FE Is Nothing Then
          m_FE = New frmFE
        End If
      End If
    End If
  End Sub

#End Region

End Class
End Namespace
