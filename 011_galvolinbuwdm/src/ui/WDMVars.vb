' Shows the variables of a WDM pool and mask as trees on tab pages, or as a checkable list when
' VarTypeChangeMode is on, and reports the user's choices to the host through events. The host
' sets WDM, calls ClearMasken and then AddMasken or ShowMasken to register each pool's default
' mask, and adds tabs with AddTab. ShowMasken fills the pool combo. A pool selection runs
' cmbPools_SelectedIndexChanged, which calls m_ShowMasken, which calls FillTree. FillTree reloads
' the pool data, fills the first tab's tree and raises OnBeforeFillPoolMaskTree and OnVars. Each
' tree node's Tag holds small XML-like elements such as VarName and Bold, written through the
' XMLTag property, whose setter leaves its result in sValueString. Inserting, creating and
' renaming a variable go through frmUIGetMSKName with m_frmUIGetMSKName_OnValidateVar attached,
' and the results reach the host as OnInserVar.
Imports galvolin.bu.wdm.WDMClass
Imports galvolin.common


Namespace ui
Public Class WDMVars

#Region "Public Events"

  ''' <summary>
  ''' Signatures of the events below; most pass a WDMVarsEventArgs, and the constructor used for it
  ''' decides which of its fields carry data.
  ''' </summary>
  Public Delegate Sub OnBeforeFillPoolMaskTreeEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  Public Delegate Sub OnInsertVarEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  Public Delegate Sub OnKeyDownEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
  Public Delegate Sub OnKeyUpEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
  Public Delegate Sub OnKeyPressEventHandler(ByVal sender As Object, ByVal e As KeyPressEventArgs)
  Public Delegate Sub OnNewVarEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  Public Delegate Sub OnPoolChangedEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  Public Delegate Sub OnVarGotFocusEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  Public Delegate Sub OnVarsEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  Public Delegate Sub OnPrintVarListHandler(ByVal sender As Object, ByVal e As EventArgs)

#Region "Private WDMVarsEventArgs"

  ''' <summary>
  ''' Event data for the control's events. Each constructor fills only the fields its event needs
  ''' and sets the rest to fixed sentinels: -1 for PoolID and MaskenID, VAR_UNDEFINED for VarType,
  ''' and Nothing or String.Empty for the strings.
  ''' </summary>
  Public Class WDMVarsEventArgs
    Inherits EventArgs
    Private sVarName As String
    Private sVarBez As String
    Private iVarType As WDMDatenClass.VARTYPES
    Private bCancel As Boolean
    Private bFloating As Boolean
    Private iPoolID As Integer
    Private iMaskenID As Integer

    Public ReadOnly Property MaskenID() As Integer
      Get
        Return iMaskenID
      End Get
    End Property

    Public ReadOnly Property PoolID() As Integer
      Get
        Return iPoolID
      End Get
    End Property

    Public ReadOnly Property VarName() As String
      Get
        Return sVarName
      End Get
    End Property

    Public ReadOnly Property VarBezeichnung() As String
      Get
        Return sVarBez
      End Get
    End Property

    Public ReadOnly Property VarType() As WDMDatenClass.VARTYPES
      Get
        Return iVarType
      End Get
    End Property

    ''' <summary>
    ''' Cancel is the one writable member, so a handler can write a result back into the instance it
    ''' received.
    ''' </summary>
    Public Property Cancel() As Boolean
      Get
        Return bCancel
      End Get
      Set(ByVal Value As Boolean)
        bCancel = Value
      End Set
    End Property

    Public ReadOnly Property Floating() As Boolean
      Get
        Return bFloating
      End Get
    End Property

    ''' <summary>
    ''' Used with only a pool id, as cmbPools_SelectedIndexChanged does and as FillTree does when
    ''' "Alle" is selected; MaskenID stays -1 to mean no single mask.
    ''' </summary>
    Public Sub New(ByVal PoolID As Int32)
      'Constructor for OnBeforeFillPoolMaskTree
      iPoolID = PoolID
      iVarType = WDMDatenClass.VARTYPES.VAR_UNDEFINED
      sVarBez = Nothing
      sVarName = Nothing
      bCancel = False
      bFloating = False
      iMaskenID = -1
    End Sub
    ''' <summary>
    ''' Used by FillTree for OnVars and for OnBeforeFillPoolMaskTree with a concrete mask; FillTree
    ''' passes -1 as MaskenID when no mask object was resolved.
    ''' </summary>
    Public Sub New(ByVal PoolID As Int32, ByVal MaskenID As Integer)
      'Constructor for OnVars
      iPoolID = PoolID
      iMaskenID = MaskenID
      iVarType = WDMDatenClass.VARTYPES.VAR_UNDEFINED
      sVarBez = Nothing
      sVarName = Nothing
      bCancel = False
      bFloating = False
    End Sub
    ''' <summary>
    ''' Name and description only, as raised by the list and tree click handlers; the tree click
    ''' passes Nothing as description.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal sBezeichnung As String)
      'Constructor for OnVarGotFocus
      iVarType = WDMDatenClass.VARTYPES.VAR_UNDEFINED
      sVarBez = sBezeichnung
      sVarName = sName
      bCancel = False
      bFloating = False
      iPoolID = -1
      iMaskenID = -1
    End Sub
    ''' <summary>
    ''' Carries the variable type chosen in the naming dialog or derived in the insert paths;
    ''' OnInserVar is raised through this constructor.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal sBezeichnung As String, ByVal iType As WDMDatenClass.VARTYPES)
      'Constructor for OnNewVar, ...
      bCancel = False
      sVarBez = sBezeichnung
      sVarName = sName
      iVarType = iType
      bFloating = False
      iPoolID = -1
      iMaskenID = -1
    End Sub
    ''' <summary>
    ''' bAbort seeds Cancel; m_frmUIGetMSKName_OnValidateVar uses this overload to raise OnNewVar.
    ''' </summary>
    Public Sub New(ByVal sName As String, ByVal sBezeichnung As String, ByVal bAbort As Boolean)
      'Constructor for OnNewVar
      bCancel = bAbort
      sVarName = sName
      sVarBez = sBezeichnung
      iVarType = WDMDatenClass.VARTYPES.VAR_UNDEFINED
      bFloating = False
      iPoolID = -1
      iMaskenID = -1
    End Sub
    ''' <summary>
    ''' Unlike the other constructors, this one sets the name and description to String.Empty
    ''' instead of Nothing.
    ''' </summary>
    Public Sub New(ByVal bFloat As Boolean)
      'Constructor for OnKeyDown, ...
      bCancel = False
      bFloating = bFloat
      sVarBez = String.Empty
      sVarName = String.Empty
      iVarType = WDMDatenClass.VARTYPES.VAR_UNDEFINED
      iPoolID = -1
      iMaskenID = -1
    End Sub
  End Class

#End Region

  ''' <summary>
  '''see Delegate definition:
  ''' Public Delegate Sub OnBeforeFillPoolMaskTreeEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnBeforeFillPoolMaskTree As OnBeforeFillPoolMaskTreeEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' Public Delegate Sub OnInsertVarEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnInserVar As OnInsertVarEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' Public Delegate Sub OnKeyDownEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnKeyDown As OnKeyDownEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' Public Delegate Sub OnKeyPressEventHandler(ByVal sender As Object, ByVal e As KeyPressEventArgs)
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnKeyPress As OnKeyPressEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' Public Delegate Sub OnKeyUpEventHandler(ByVal sender As Object, ByVal e As KeyEventArgs)
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnKeyUp As OnKeyUpEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' Public Delegate Sub OnNewVarEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnNewVar As OnNewVarEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' Public Delegate Sub OnPoolChangedEventHandler(ByVal sender As Object, ByVal e As WDMVarsEventArgs)
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnPoolChanged As OnPoolChangedEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnVarGotFocus As OnVarGotFocusEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnVars As OnVarsEventHandler

  ''' <summary>
  '''see Delegate definition:
  ''' Public Delegate Sub OnPrintVarListHandler(ByVal sender As Object, ByVal e As EventArgs)
  ''' </summary>
  ''' <remarks></remarks>
  Public Event OnPrintVarList As OnPrintVarListHandler


#End Region

#Region "PrivateClasses"
  ''' <summary>
  ''' Settings for one tab, written by AddTab. AllowAddVars gates deleting, renaming, the Delete and
  ''' Apps keys and the new-variable button. The validation handler also treats sVarPrefix as
  ''' reserved for tabs that do not allow adding.
  ''' </summary>
  Private Structure tVarsType
    Dim sCaption As String
    Dim AllowAddVars As Boolean
    Dim sVarPrefix As String
  End Structure

  ''' <summary>
  ''' Pairs a pool with its default mask. FillPoolCombo lists a pool only if it has an entry here,
  ''' and cmbPools_SelectedIndexChanged reads the mask from here.
  ''' </summary>
  Private Structure tPoolDefaultMask
    Dim lPoolId As Integer
    Dim lMaskID As Integer
  End Structure
#End Region

#Region "Privates"
  ''' <summary>
  ''' Bit flags set through the Suche property; tsVars_SelectedIndexChanged also tests the Suche_Tab
  ''' bit.
  ''' </summary>
  Private m_Suche As wdm.WDMClass.EnumSuche
  ''' <summary>
  ''' Injected once through the WDM property. Pools, masks and variable data (Daten) are all read
  ''' from it.
  ''' </summary>
  Private WithEvents mWDM As wdm.WDMClass
  ''' <summary>
  ''' Variables created with the new-variable button. AddTempVars copies them back into mWDM.Daten
  ''' after each reload, and the delete and rename handlers keep this collection in step.
  ''' </summary>
  Private m_colTempNewUserVars As galvolin.bu.wdm.colWdmDaten
  ''' <summary>
  ''' When set, the list view lvwVars replaces the trees. AddTab refuses to run, and AddVar, MarkVar
  ''' and SelectVar switch to their list branches.
  ''' </summary>
  Private mbVarTypeChangeMode As Boolean
  ''' <summary>
  ''' The handlers for OnInsertVar and OnUnload are bound through WithEvents, so they fire only for
  ''' the instance held in this field.
  ''' </summary>
  Private WithEvents frmChild As galvolin.bu.wdm.ui.frmVarSearch


  ''' <summary>
  ''' Indexed like the tab pages by AddTab, and read by tab index in the click, key, delete and
  ''' validation handlers.
  ''' </summary>
  Private tVars() As tVarsType
  ''' <summary>
  ''' Last selected tab index, set in tsVars_SelectedIndexChanged.
  ''' </summary>
  Private m_lCurTab As Int32
  ''' <summary>
  ''' Starts at 1 in the constructor and is reset to the tab page count at the end of each AddTab;
  ''' loops over the trees and over tVars use it as their bound.
  ''' </summary>
  Private mlNumTabs As Int32
  ''' <summary>
  ''' One tree per tab page, with the index equal to the tab index; slots for pages without a tree,
  ''' such as the search tab, stay Nothing. Slot 0 is the tree that FillTree fills and LockTree
  ''' toggles.
  ''' </summary>
  Private treeVars(0) As TreeView
  ''' <summary>
  ''' Stays unallocated until ClearMasken; AddMasken and lGetPoolDefaultMaskIndex call UBound and
  ''' LBound on it, which throw on an unallocated array, so ClearMasken must run first.
  ''' </summary>
  Private m_tPoolDefaultMask() As tPoolDefaultMask
  Private mbShowVarTypes As Boolean
  Private m_bAllowNewVars As Boolean
  ''' <summary>
  ''' Passed on to the search form by XpBtnVarSearch_Click.
  ''' </summary>
  Private mRPrinter As galvolin.ui.RAPrinter
  ''' <summary>
  ''' Output of the XMLTag setter. Its ValueString argument is ByVal, so callers must copy this
  ''' field into the node's Tag right after each assignment, before another XMLTag write replaces
  ''' it.
  ''' </summary>
  Private sValueString As String
#End Region

#Region "Trace"
  'Define Trace utility
  Private oTrace As galvolin.common.xptrace.XPTrace = Nothing
#End Region

#Region "Properties"

  ''' <summary>
  ''' Setting this adds or removes the "Suche" tab and shows or hides the search button according to
  ''' the Suche_Tab and Suche_Button bits.
  ''' </summary>
  Public Property Suche() As wdm.WDMClass.EnumSuche
    Get
      Return Me.m_Suche
    End Get
    Set(ByVal value As wdm.WDMClass.EnumSuche)
      ' neue Implementierung
      m_Suche = value

      ' Bit test, so combined values such as Suche_TabUndButton also add the tab.
      If (m_Suche And WDMClass.EnumSuche.Suche_Tab) = WDMClass.EnumSuche.Suche_Tab Then

        ' prüfen ob Tab Suche in der SammlungTabPages enthalten ist
        If tsVars.GetTabPageIndex("Suche") = -1 Then
          ' wenn nein, den Tab Suche hinzufügen
          tsVars.TabPages.Add("SUCHE", "Suche")
          tsVars.TabPages("SUCHE").ToolTipText = "Suche nach Variablen"
        End If
      Else
        If tsVars.GetTabPageIndex("Suche") <> -1 Then
          ' wenn ja, den Tab Suche entfernen
          tsVars.TabPages.RemoveAt(tsVars.GetTabPageIndex("Suche"))
        End If

        ' With the search tab gone, the embedded search control is hidden as well.
        If CrtlWDMSearch1.Visible = True Then
          CrtlWDMSearch1.Visible = False
        End If
      End If

      ' The button is visible when any bit of Suche_Button is set in the value.
      XpBtnVarSearch.Visible = ((m_Suche And WDMClass.EnumSuche.Suche_Button) <> 0)


    End Set
  End Property

  ''' <summary>
  ''' Exposes the designer tree that AddTab copies location, size, indent and anchoring from; it is
  ''' not one of the per-tab trees in treeVars.
  ''' </summary>
  Public ReadOnly Property TreeView() As TreeView
    Get
      Return Me.TreeView1
    End Get
  End Property

  ''' <summary>
  ''' The new value is accepted only while no tab page exists. Turning the mode on shows the list,
  ''' disables the new-variable button and hides the pool combo. Turning it off stores the flag and
  ''' changes no controls.
  ''' </summary>
  Public Property VarTypeChangeMode() As Boolean
    Get
      Return mbVarTypeChangeMode
    End Get
    Set(ByVal Value As Boolean)
      If tsVars.TabPages.Count = 0 Then
        mbVarTypeChangeMode = Value
        If Value Then
          lvwVars.Visible = True
          XpBtnNewVar.Enabled = False
          cmbPools.Visible = False
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' Only the first non-empty assignment is kept, and it is also handed to the embedded search
  ''' control; later assignments are ignored without notice.
  ''' </summary>
  Public Property WDM() As WDMClass
    Get
      Return mWDM
    End Get
    Set(ByVal Value As WDMClass)
      If mWDM Is Nothing Then
        mWDM = Value
        CrtlWDMSearch1.WDM = Value
      End If
    End Set
  End Property

  Public Property Printer() As galvolin.ui.RAPrinter
    Get
      Return mRPrinter
    End Get
    Set(ByVal Value As galvolin.ui.RAPrinter)
      mRPrinter = Value
    End Set
  End Property

  ''' <summary>
  ''' Read by the insert, double-click and new-variable paths to decide whether frmUIGetMSKName is
  ''' shown so the user can confirm the name and type.
  ''' </summary>
  Public Property ShowVarTypes() As Boolean
    Get
      Return mbShowVarTypes
    End Get
    Set(ByVal Value As Boolean)
      mbShowVarTypes = Value
    End Set
  End Property

  ''' <summary>
  ''' Also enables the new-variable button directly; tsVars_SelectedIndexChanged later combines this
  ''' flag with the selected tab's AllowAddVars.
  ''' </summary>
  Public Property AllowNewVars() As Boolean
    Get
      Return m_bAllowNewVars
    End Get
    Set(ByVal Value As Boolean)
      m_bAllowNewVars = Value
      Me.XpBtnNewVar.Enabled = Value
    End Set
  End Property

#End Region

#Region "Hidden Indizierte Property XMLTag"

  ''' <summary>
  ''' Reads or writes one element of the form &lt;Name Type=TypeName&gt;value&lt;/Name&gt; inside a
  ''' tag string. The getter converts the text back to the stored type; the setter replaces any
  ''' existing element of that name and appends a new one. Example: reading "VarName" from
  ''' "&lt;VarName Type=System.String&gt;ABC&lt;/VarName&gt;" finds the type between "Type=" and
  ''' "&gt;", the value "ABC" between "&gt;" and "&lt;/VarName&gt;", and returns the string "ABC".
  ''' </summary>
  Private Property XMLTag(ByVal ValueString As String, ByVal sTagName As String, Optional ByVal vsDefault As Object = Nothing) As Object

    Get

      Dim lStart As Int32
      Dim lEnd As Int32
      Dim sTypeString As String
      Dim retVal As Object

      ' Without a caller default, a missing element yields a new plain Object, whose ToString
      ' gives "System.Object"; callers that need an empty result pass String.Empty.
      If vsDefault Is Nothing Then
        vsDefault = New Object
      End If

      'Code für compatibilität für alte Datenbanksätze (ohne Tagname)
      lStart = InStr(1, ValueString, "<" & sTagName & " ")
      ' The element is recognised only as "<Name " followed by a space, which the setter writes
      ' every time; other text in the string is ignored.
      If lStart > 0 Then

        lEnd = InStr(lStart, ValueString, "Type=")
        lStart = InStr(lEnd, ValueString, ">")

        ' Length is the distance from the end of "Type=" to the closing ">" of the opening tag;
        ' for the example above, Mid(s, 15, 13) gives "System.String".
        sTypeString = Mid(ValueString, lEnd + Len("Type="), lStart - lEnd - Len("Type="))
        lEnd = InStr(lStart, ValueString, "</" & sTagName & ">")
        Dim sValue As String

        'values are always stored as string 
        sValue = XMLtoString(Mid(ValueString, lStart + 1, lEnd - lStart - 1))
        ' The type name is lowercased before matching; names not listed fall through to Case Else
        ' and come back as strings.
        Select Case LCase(sTypeString)
          Case "system.int8", "System.byte" : retVal = CByte(sValue)
          Case "system.int16", "system.short" : retVal = CShort(sValue)
          Case "system.int32", "system.integer" : retVal = CInt(sValue)
          Case "system.int64", "system.long" : retVal = CLng(sValue)
          Case "system.single" : retVal = CSng(sValue)
          Case "system.double" : retVal = CDbl(sValue)
          Case "system.currency" : retVal = CDec(sValue)
          Case "system.decimal" : retVal = CDec(sValue)
          Case "system.date" : retVal = CDate(sValue)
          ' Mid can return Nothing only for a Nothing input, and this branch maps that to
          ' String.Empty so string callers can call ToString safely.
          Case "system.string"
            If sValue Is Nothing Then
              retVal = String.Empty
            Else
              retVal = sValue
            End If
          Case "system.boolean" : retVal = CBool(sValue)
          Case Else : retVal = sValue
        End Select
      Else
        ' No element of that name, so the caller's default is returned unconverted.
        retVal = vsDefault
      End If
      Return retVal

    End Get

    Set(ByVal value As Object)

      Dim lStart As Int32
      Dim lEnd As Int32
      ' Setter: the existing element, if any, is cut out first so that writing the same tag twice
      ' leaves one element, not two.
      lStart = InStr(1, ValueString, "<" & sTagName & " ")

      'Code für Compatibilität mit alten Datenbanksätzen (ohne Tagnamen)
      If lStart > 0 Then
        lEnd = InStr(lStart, ValueString, "</" & sTagName & ">")
        ' Keeps the text before "<Name " and the text after "</Name>". Example: "<Bold
        ' Type=System.Boolean>False</Bold>" becomes the empty string before the new element is
        ' appended.
        ValueString = Strings.Left(ValueString, lStart - 1) & Mid(ValueString, lEnd + Len("</" & sTagName & ">"))
      End If
      ' The runtime type name is recorded so the getter can convert back. Example: writing True
      ' for "Bold" appends "<Bold Type=System.Boolean>True</Bold>", which the getter returns
      ' through CBool. Only "&" is escaped here, because StringToXML runs without bExtended.
      ValueString &= "<" & sTagName _
        & " " _
        & "Type=" _
        & value.GetType.ToString _
        & ">" _
        & StringToXML(CStr(value)) _
        & "</" & sTagName & ">"
      ' ValueString is a ByVal copy, so this field is the only place where the result reaches the
      ' caller.
      sValueString = ValueString

    End Set

  End Property

#End Region

#Region "InterfaceImplementation"

  ''' <summary>
  ''' Sets up the designer controls, removes the design-time sample tab and turns on both the search
  ''' tab and the search button through the Suche setter.
  ''' </summary>
  Public Sub New()

    ' Dieser Aufruf ist für den Designer erforderlich.
    InitializeComponent()

    'Variablendefinitionen
    mlNumTabs = 1

    ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    'Init Tabs
    tsVars.TabPages.Remove(WDMVarVorlage) 'VorlageTab ist zur Designzeit eingefügt, 
    'nur für visuelle Beurteilung und kann jetzt entfernt werden.

    Suche = EnumSuche.Suche_TabUndButton
    ' Must exist before any tab or variable is created, because XpBtnNewVar_Click, the delete
    ' handler and AddTempVars use it without a null check.
    m_colTempNewUserVars = New colWdmDaten

    sValueString = String.Empty

    ' init Backcolor
    If BE_Lib.AufParameterAktiv(60024) Then
      Me.BackColor = Color.White
      Me.Panel1.BackColor = Color.White
      Me.CrtlWDMSearch1.BackColor = Color.White

      Me.WDMVarVorlage.BackColor = Color.White
      Me.WDMSucheVorlage.BackColor = Color.White
      Me.lvwVars.BackColor = Color.White

      Me.frVarFilter.BackColor = Color.White
      Me.frVarBezeichnung.BackColor = Color.White
      Me.tsVars.Appearance = TabAppearance.Normal
      Me.tsVars.Alignment = TabAlignment.Top
      Me.tsVars.DrawMode = TabDrawMode.OwnerDrawFixed

      Me.XpBtnNewVar.BackColor = Color.White
      Me.XpBtnNewVar.FlatAppearance.BorderColor = Color.Black
      Me.XpBtnVarPrint.BackColor = Color.White
      Me.XpBtnVarPrint.FlatAppearance.BorderColor = Color.Black
      Me.XpBtnVarSearch.BackColor = Color.White
      Me.XpBtnVarSearch.FlatAppearance.BorderColor = Color.Black

    End If


  End Sub

#End Region

#Region "Private Functions"

  ''' <summary>
  ''' Every tree that AddTab creates shares these handlers. The handlers find their tree through
  ''' tsVars.SelectedIndex, not through the sender.
  ''' </summary>
  Private Sub InitTreeViewHandler(ByVal oTree As TreeView)
    AddHandler oTree.NodeMouseDoubleClick, AddressOf treeVars_DblClick
    AddHandler oTree.NodeMouseClick, AddressOf treeVars_Click
    AddHandler oTree.AfterCollapse, AddressOf treeVars_Collapse
    AddHandler oTree.AfterExpand, AddressOf treeVars_Expand
    AddHandler oTree.KeyDown, AddressOf treeVars_KeyDown
    AddHandler oTree.KeyPress, AddressOf treeVars_KeyPress
    AddHandler oTree.MouseDown, AddressOf treeVars_MouseDown
  End Sub

  ''' <summary>
  ''' Mirrors InitTreeViewHandler, detaching the same seven handlers from a tree.
  ''' </summary>
  Private Sub DeleteTreeViewHandler(ByVal oTree As TreeView)
    RemoveHandler oTree.NodeMouseDoubleClick, AddressOf treeVars_DblClick
    RemoveHandler oTree.NodeMouseClick, AddressOf treeVars_Click
    RemoveHandler oTree.AfterCollapse, AddressOf treeVars_Collapse
    RemoveHandler oTree.AfterExpand, AddressOf treeVars_Expand
    RemoveHandler oTree.KeyDown, AddressOf treeVars_KeyDown
    RemoveHandler oTree.KeyPress, AddressOf treeVars_KeyPress
    RemoveHandler oTree.MouseDown, AddressOf treeVars_MouseDown
  End Sub

  ''' <summary>
  ''' Registers or updates the default mask for one pool. Example: after ClearMasken the array holds
  ''' {(pool 0, mask 0)}; AddMasken(7, 3) grows it to two entries with slot 1 = (3, 7), and a later
  ''' AddMasken(9, 3) only changes slot 1's mask to 9.
  ''' </summary>
  Public Sub AddMasken(ByVal lMaske As Integer, ByVal lPool As Integer)

    Dim lIndex As Integer = lGetPoolDefaultMaskIndex(lPool)

    If lIndex <> -1 Then
      If m_tPoolDefaultMask(lIndex).lMaskID <> lMaske Then
        m_tPoolDefaultMask(lIndex).lMaskID = lMaske
      End If
    Else
      ReDim Preserve m_tPoolDefaultMask(UBound(m_tPoolDefaultMask) + 1)
      With m_tPoolDefaultMask(UBound(m_tPoolDefaultMask))
        .lMaskID = lMaske
        .lPoolId = lPool
      End With
    End If
  End Sub

  ''' <summary>
  ''' Registers the mask, unless the pool is -1, and rebuilds the pool combo. If the pool appears in
  ''' the combo, selecting it runs cmbPools_SelectedIndexChanged, which shows the pool's registered
  ''' default mask, so the method returns there. m_ShowMasken is called directly only when the pool
  ''' is not listed.
  ''' </summary>
  Public Sub ShowMasken(ByVal lCurMaske As Integer, ByVal lCurPool As Integer)

    If lCurPool <> -1 Then
      AddMasken(lCurMaske, lCurPool)
    End If

    FillPoolCombo()

    For i As Int32 = 0 To cmbPools.Items.Count - 1
      If CInt(CType(cmbPools.Items(i), galvolin.ui.XPComfoItem).ItemData) = lCurPool Then
        cmbPools.SelectedIndex = i
        Exit Sub
      End If
    Next

    m_ShowMasken(lCurMaske, lCurPool)

  End Sub

  ''' <summary>
  ''' Linear search that returns the index of the first entry for the pool, or -1 when none exists.
  ''' </summary>
  Private Function lGetPoolDefaultMaskIndex(ByVal lPoolId As Integer) As Integer

    ' Funktionszweck: Default-Maske für einen Pool suchen
    Dim lRet As Integer = -1

    For l As Integer = LBound(m_tPoolDefaultMask) To UBound(m_tPoolDefaultMask)
      If m_tPoolDefaultMask(l).lPoolId = lPoolId Then
        lRet = l
        Exit For
      End If
    Next

    Return lRet

  End Function

  ''' <summary>
  ''' Rebuilds the mask combo for one pool and then refills the tree. Item 0 is "Alle"; every mask
  ''' of the pool follows. The current mask is prefixed with Chr(183) and a space, and the others
  ''' with two spaces, so that FillTree can strip exactly two characters and recognise the current
  ''' mask by its first character.
  ''' </summary>
  Private Sub m_ShowMasken(ByVal lCurMaske As Integer, ByVal lCurPool As Integer)
    'Diese Prozedur füllt die Maskenauswahl des Pools und aktualisiert die Treeeinträge
    Dim bFound As Boolean

    If Not mWDM Is Nothing Then
      With cmbMasken
        ' Disabled while items are added and selected: each selection change runs
        ' cmbMasken_SelectedIndexChanged, which calls FillTree, and FillTree returns early while
        ' the combo is disabled. As a result, only the explicit FillTree at the end of this method
        ' fills the tree.
        .Enabled = False
        .Items.Clear()
        .Items.Add("Alle")
        For Each Maske As WDMMaskenClass In mWDM.Masken.Values
          If Maske.PoolId = lCurPool Then
            If Maske.MaskenId = lCurMaske Then
              .Add(Chr(183) & " " & Maske.Name & " - " & Maske.Beschreibung)
            Else
              .Add("  " & Maske.Name & " - " & Maske.Beschreibung)
            End If
            ' The mask id is stored on the item just added so that the search below can compare
            ' ids instead of display text.
            CType(.Items(.Items.Count - 1), galvolin.ui.XPComfoItem).ItemData = Maske.MaskenId
          End If
        Next

        bFound = False
        ' Starts at 1 so "Alle" is never matched by mask id.
        For i As Integer = 1 To .Items.Count - 1
          If CInt(CType(.Items(i), galvolin.ui.XPComfoItem).ItemData) = lCurMaske Then
            bFound = True
            .SelectedIndex = i
            Exit For
          End If
        Next
        If Not bFound Then
          If .Items.Count > 0 Then
            .SelectedIndex = 0
          Else
            .SelectedIndex = -1
          End If
        End If
        ' The combo stays enabled only when a real mask is selected; with "Alle" selected,
        ' FillTree finds it disabled, clears the tree and stops.
        .Enabled = .SelectedIndex > 0
        .Refresh()
      End With

      Me.FillTree()
    End If

  End Sub

  ''' <summary>
  ''' Adds a tab page with its own tree and returns the new page's index, or -1 in
  ''' VarTypeChangeMode. The shared pool combo, mask filter panel and description options panel are
  ''' moved onto the new page as requested, and the tree height is fitted to whatever sits below it.
  ''' </summary>
  Public Function AddTab(ByVal Caption As String, _
                         ByVal AllowAddVars As Boolean, _
                         ByVal sVarPrefix As String, _
                         ByVal sToolTip As String, _
                         Optional ByVal bWithPools As Boolean = False, _
                         Optional ByVal bWithMasken As Boolean = False, _
                         Optional ByVal bWithOptions As Boolean = False) As Integer
    Dim nt As TabPage
    Dim nw As TreeView
    Dim ncmb As galvolin.ui.XPComfo
    Dim pnl As Panel = Nothing
    Dim l As Int32

    If mbVarTypeChangeMode Then
      AddTab = -1
      Exit Function
    End If

    ' Grows tVars and records the settings so the entry's index lines up with the page index when
    ' the search tab exists. Example: with pages [Suche] and mlNumTabs 1, the first call writes
    ' tVars(0); after it, the pages are [new, Suche] and mlNumTabs is 2, so the next call writes
    ' tVars(1).
    ReDim Preserve tVars(mlNumTabs)
    With tVars(mlNumTabs - 1)
      .sCaption = Caption
      .AllowAddVars = AllowAddVars
      .sVarPrefix = sVarPrefix
    End With

    nt = New TabPage(Caption)
    nt.Name = Caption
    ' The variable prefix is kept in the page's Tag as well as in tVars.
    nt.Tag = sVarPrefix
    nt.ToolTipText = sToolTip
    ' The search page is taken out and put back after the new page, so the search tab stays last.
    Dim lSuche As Int32 = tsVars.GetTabPageIndex("Suche")
    If lSuche >= 0 Then
      tsVars.TabPages.Remove(WDMSucheVorlage)
    End If
    tsVars.TabPages.Add(nt)
    l = tsVars.TabPages.Count - 1
    If lSuche >= 0 Then
      tsVars.TabPages.Add(WDMSucheVorlage)
    End If
    mlNumTabs = tsVars.TabPages.Count

    ' Controls.Add reparents the shared combo, so the last tab added with bWithPools is the one
    ' that shows it.
    If bWithPools Then
      ncmb = cmbPools
      nt.Controls.Add(ncmb)
    End If

    nw = New TreeView()

    InitTreeViewHandler(nw)

    nw.ContextMenuStrip = mnuPopup
    ' The new tree takes its geometry from the designer's TreeView1 and is then inset by 4 pixels
    ' on each side of the page.
    nw.Location = TreeView1.Location
    nw.Size = TreeView1.Size
    nw.Indent = TreeView1.Indent
    nw.Anchor = TreeView1.Anchor
    nw.Left = 4
    nw.Width = nt.Width - 8

    nw.Nodes.Clear()

    ' Without a pool combo, the tree moves up to where the combo would have been.
    If Not bWithPools Then
      'Masken combo nach oben, da pool fehlt
      nw.Top = cmbPools.Top
      nw.Height = frVarFilter.Top - cmbPools.Top - 4
    End If
    cmbPools.Width = nw.Width - cmbPools.Left
    nt.Controls.Add(nw)
    ' Sized to the page count after the search page has been put back, so the search page's slot
    ' exists but stays Nothing; loops over treeVars skip Nothing slots.
    ReDim Preserve treeVars(tsVars.TabPages.Count - 1)
    treeVars(l) = nw
    If Not nw Is Nothing Then
      nw.Enabled = True
    End If


    ' The mask filter panel is shared as well. Without the options panel it sits at the bottom,
    ' and the tree ends 4 pixels above it. Example: page height 400 and panel height 60 give a
    ' panel top of 336 and a tree height of 332 minus the tree's top.
    If bWithMasken Then
      pnl = frVarFilter
      pnl.Visible = True
      If Not bWithOptions Then
        'Masken combo nach unten, da kein Otions panel
        pnl.Top = nt.Height - pnl.Height - 4
        nw.Height = pnl.Top - nw.Top - 4
      End If
      nt.Controls.Add(pnl)
    Else
      nw.Height = frVarBezeichnung.Top - nw.Top - 4
    End If
    cmbMasken.Width = nw.Width - cmbMasken.Left

    ' The options panel always sits at the bottom when requested; if the mask panel is also
    ' present, the mask panel keeps the position set for it earlier.
    If bWithOptions Then
      pnl = frVarBezeichnung
      pnl.Top = nt.Height - pnl.Height - 4
      If Not bWithMasken Then
        'Bezeichnung stays on the bottom, variables tree becomes taller
        nw.Height = frVarBezeichnung.Top - nw.Top - 4
      End If
      nt.Controls.Add(pnl)
    Else
      If Not bWithMasken Then
        'if no options pane and no masken combo nw has to become larger
        nw.Height = nt.Height - nw.Top - 4
      Else
        ' pnl is still the mask filter panel from above, so with masks but no options the mask
        ' panel is pinned to the bottom here.
        pnl.Top = nt.Height - pnl.Height - 4
        nw.Height = pnl.Top - nw.Top - 4
      End If

    End If

    AddTab = l

  End Function

  ''' <summary>
  ''' In VarTypeChangeMode, adds a list row of name, description and type label, with amount
  ''' variables checked; otherwise adds or updates a node through CreateNode_New on the given tab's
  ''' tree.
  ''' </summary>
  Public Sub AddVar(ByVal TabNr As Integer, ByVal VarName As String, Optional ByVal Beschreibung As String = Nothing)

    Dim NewItem As ListViewItem
    Dim Typ As WDMDatenClass
    If mbVarTypeChangeMode Then
      ' The item key is the uppercased name, which GetItem relies on because MarkVar and SelectVar
      ' uppercase the name they search for.
      NewItem = lvwVars.Items.Add(UCase(VarName), VarName)
      If Len(Beschreibung) = 0 Then
        NewItem.SubItems(1).Text = VarName
      Else
        NewItem.SubItems(1).Text = Beschreibung
      End If
      Typ = mWDM.Daten.Item(VarName)
      ' "Text" is the label for variables missing from Daten and for types not listed below.
      NewItem.SubItems(2).Text = "Text"
      If Not Typ Is Nothing Then
        Select Case Typ.VarTyp
          Case WDMDatenClass.VARTYPES.VAR_DATUM
            NewItem.SubItems(2).Text = "Datum"
          Case WDMDatenClass.VARTYPES.VAR_BETRAG
            NewItem.SubItems(2).Text = "Betrag"
            NewItem.Checked = True
          Case WDMDatenClass.VARTYPES.VAR_CHECKBOX
            NewItem.SubItems(2).Text = "Ja/Nein-Checkbox"
          Case WDMDatenClass.VARTYPES.VAR_IFBEDINGUNG
            ' The condition-checkbox type gets its label and check mark only when UIVars.RA2008()
            ' is true; otherwise the row keeps "Text".
            If UIVars.RA2008() Then
              NewItem.SubItems(2).Text = "Ja/Nein-Checkbox für Textbausteine"
              NewItem.Checked = True
            End If

          Case WDMDatenClass.VARTYPES.VAR_ADRESSE
            NewItem.SubItems(2).Text = "Adressnummer"
        End Select

      End If
    Else
      CreateNode_New(treeVars(TabNr), VarName, Beschreibung)
    End If

  End Sub


  ''' <summary>
  ''' Undoes MarkVar. In list mode, every row turns black and loses bold. In tree mode, only the
  ''' top-level nodes of each tree are visited: their color is reset, and bold nodes lose bold and
  ''' have Bold=False written into their tag, which treeVars_Expand reads.
  ''' </summary>
  Public Sub ResetMarkedVars()

    Dim sVarName As String
    If mbVarTypeChangeMode Then
      For Each li As ListViewItem In lvwVars.Items
        li.ForeColor = Color.Black
        If li.Font.Bold Then
          li.Font = New Font(li.Font, li.Font.Style Xor FontStyle.Bold)
        End If
      Next
    Else
      For I As Integer = 0 To mlNumTabs - 1
        If treeVars(I) Is Nothing = False Then
          For Each Node As TreeNode In treeVars(I).Nodes
            If Not (Node.ForeColor = SystemColors.WindowText) Then Node.ForeColor = SystemColors.WindowText
            If Node.NodeFont.Bold Then
              Node.NodeFont = New Font(Node.NodeFont, Node.NodeFont.Style Xor FontStyle.Bold)
              If Node.Tag IsNot Nothing Then
                sVarName = Node.Tag.ToString()
              Else
                sVarName = String.Empty
              End If
              ' The node's current tag string is passed as the XML source, and the result arrives
              ' in sValueString, which the next line stores back.
              Me.XMLTag(sVarName, "Bold") = False
              Node.Tag = sValueString
            End If
          Next
        End If
      Next
    End If
  End Sub


  ''' <summary>
  ''' Highlights a variable as used, by making it blue and optionally bold. The trees are searched
  ''' in tab order with GetNode, which looks only at top-level keys, and the first match wins. In
  ''' tree mode the tag always receives Bold=True, whatever the value of bBold.
  ''' </summary>
  Public Sub MarkVar(ByVal sVarName As String, ByVal bBold As Boolean, Optional ByVal TabNr As Integer = 0)

    Dim Node As TreeNode, I As Integer
    Dim sVarExtract As String
    sVarName = UCase(sVarName)
    If mbVarTypeChangeMode Then
      Dim Itm As ListViewItem
      Itm = GetItem(sVarName)

      If Itm Is Nothing = False Then
        Itm.ForeColor = Color.Blue
        If bBold Then
          Itm.Font = New Font(Itm.Font, FontStyle.Bold)
        Else
          ' Removes bold by toggling the bit with Xor, and only if bold is set, so other style
          ' bits survive.
          If (Itm.Font.Style And FontStyle.Bold) = FontStyle.Bold Then
            Itm.Font = New Font(Itm.Font, Itm.Font.Style Xor FontStyle.Bold)
          End If
        End If
      End If

    Else
      Node = Nothing
      For I = 0 To mlNumTabs - 1
        Node = GetNode(treeVars(I), sVarName)
        If Not Node Is Nothing Then
          Exit For
        End If
      Next
      If Not Node Is Nothing Then
        Node.ForeColor = Color.Blue
        If bBold Then
          Node.NodeFont = New Font(Node.NodeFont, FontStyle.Bold)
        Else
          If (Node.NodeFont.Style And FontStyle.Bold) = FontStyle.Bold Then
            Node.NodeFont = New Font(Node.NodeFont, Node.NodeFont.Style Xor FontStyle.Bold)
          End If
        End If
        If Node.Tag IsNot Nothing Then
          sVarExtract = Node.Tag.ToString()
        Else
          sVarExtract = String.Empty
        End If
        If Len(Node.Text) > 3 Then
          Node.Text = Node.Text
        End If

        Me.XMLTag(sVarExtract, "Bold") = True
        Node.Tag = sValueString                                'Dieser Strich markiert die Variable im Baustein
        ' A used node inside a collapsed parent is otherwise hidden, so the parent is colored
        ' blue; treeVars_Expand resets that color when the parent is opened, unless the parent's
        ' own tag says Bold.
        If Not (Node.Parent Is Nothing) Then
          If Not (Node.Parent.IsExpanded) Then
            Node.Parent.ForeColor = Color.Blue
            If bBold Then
              Node.NodeFont = New Font(Node.NodeFont, FontStyle.Bold)
            End If
          End If
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' Looks up a list row by key. The ListView string indexer returns Nothing for an unknown key,
  ''' and any exception also leaves the result Nothing.
  ''' </summary>
  Private Function GetItem(ByVal sVarName As String) As ListViewItem
    Dim lvItem As ListViewItem
    lvItem = Nothing
    Try
      lvItem = lvwVars.Items.Item(sVarName)
    Catch ex As Exception

    End Try


    Return lvItem
  End Function

  ''' <summary>
  ''' In list mode, selects and scrolls to the row, or clears the selection when the name is
  ''' unknown. In tree mode, it searches the trees' top-level keys, switches to the tab where the
  ''' variable was found, and selects and shows the node.
  ''' </summary>
  Public Sub SelectVar(ByVal sVarName As String, Optional ByVal TabNr As Integer = 0)

    Dim Node As TreeNode
    Dim Itm As ListViewItem
    Dim Tr As Integer
    sVarName = UCase(sVarName)
    If mbVarTypeChangeMode Then
      Itm = GetItem(sVarName)
      If Itm Is Nothing Then
        lvwVars.SelectedItems.Clear()
      Else
        Itm.Selected = True
        Itm.EnsureVisible()
      End If
    Else
      Node = Nothing

      ' An exception during the search, for example from a tree slot that is Nothing, ends it with
      ' Node still Nothing, so nothing is selected.
      Try
        For Tr = 0 To mlNumTabs - Tr
          Node = treeVars(Tr).Nodes.Item(sVarName)
          If Node Is Nothing = False Then
            tsVars.SelectedIndex = Tr
            Exit For
          End If

        Next
      Catch ex As Exception

      End Try

      If Not Node Is Nothing Then
        Node.EnsureVisible()
        Node.TreeView.SelectedNode = Node
      End If
    End If
  End Sub

#End Region

#Region "Controls GotFocus,..."
  ''' <summary>
  ''' Called once from WDMVars_Paint so the columns are sized to the content loaded by then.
  ''' </summary>
  Private Sub ResizeColumns()
    lvwVars.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent)
  End Sub

  ''' <summary>
  ''' Every mask change refills the tree; FillTree returns at once while m_ShowMasken has the combo
  ''' disabled. Parameter 50004 adds a repaint of the tab control.
  ''' </summary>
  Private Sub cmbMasken_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbMasken.SelectedIndexChanged
    'Beim Zurückkehren aus einem anderen Pool :  
    FillTree()

    If BE_Lib.AufParameterAktiv(50004) Then
      tsVars.Refresh()
    End If
  End Sub

  ''' <summary>
  ''' Uses mask 0 when the pool has no registered default mask. m_ShowMasken then picks "Alle"
  ''' unless a mask with id 0 exists, and FillTree leaves the tree empty in that case.
  ''' </summary>
  Private Sub cmbPools_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPools.SelectedIndexChanged
    Dim lPool As Integer
    Dim lMaske As Integer

    lMaske = 0

    ' Pool und Maske aus combobox holen
    lPool = CInt(CType(cmbPools.Items(cmbPools.SelectedIndex), galvolin.ui.XPComfoItem).ItemData)
    Dim lIndex As Integer = lGetPoolDefaultMaskIndex(lPool)
    If lIndex <> -1 Then
      lMaske = m_tPoolDefaultMask(lIndex).lMaskID
    End If

    ' Masken behandeln
    m_ShowMasken(lMaske, lPool)

    ' Notify das ich neuen pool ausgesucht habe
    RaiseEvent OnPoolChanged(Me, New WDMVarsEventArgs(lPool))

  End Sub

  ''' <summary>
  ''' The embedded search control feeds the same insert path as the separate search form, converting
  ''' its event data.
  ''' </summary>
  Private Sub ctrlWDMSearch1_InsertVar(ByVal sender As Object, ByVal e As galvolin.bu.wdm.ui.crtlWDMSearch.InsertVarEventArgs) Handles CrtlWDMSearch1.OnInsertVar
    'InsertVar
    frmChild_InsertVar(sender, New frmVarSearch.VarSearchEventArgs(e.VarName, e.VarType, e.Beschreibung))
  End Sub

  ''' <summary>
  ''' Handles an insert request from search. A variable missing from mWDM.Daten raises nothing. A
  ''' real variable, one without the VIRTUAL bit, is inserted with the type from the request, after
  ''' confirmation when ShowVarTypes is set. A virtual variable is inserted as a checkbox when it is
  ''' "RAA$Vorsteuer" or its last dotted segment is one of four flag names, again after
  ''' confirmation; any other virtual variable is inserted as text. Cancelling a dialog raises
  ''' nothing.
  ''' </summary>
  Private Sub frmChild_InsertVar(ByVal sender As Object, ByVal e As frmVarSearch.VarSearchEventArgs) Handles frmChild.OnInsertVar
    Dim WdmVar As WDMDatenClass = Nothing

    If mWDM.Daten.ContainsKey(e.VarName) Then
      WdmVar = CType(mWDM.Daten.Item(e.VarName), WDMDatenClass)
    End If
    If WdmVar IsNot Nothing Then
      ' VIRTUAL bit clear: a stored data variable, not a virtual one.
      If (WdmVar.Status And VARSTAT.VIRTUAL) = 0 Then

        Select Case WdmVar.VarTyp
          Case 2 To 3, 99 To 100, WDMDatenClass.VARTYPES.VAR_ADRESSE
            Select Case WdmVar.VarTyp
              Case WDMDatenClass.VARTYPES.VAR_ADRESSE
              Case Else
            End Select
        End Select

        WdmVar = Nothing

        ' The confirmation dialog here is shown without the validation handler, unlike the other
        ' paths.
        If mbShowVarTypes Then

          Dim abort As Boolean

          Using NeederrName As New frmUIGetMSKName()
            abort = Not NeederrName.GetVariablenName(e.VarName, e.Bezeichnung, e.VarType, False)
          End Using
          If abort Then
            Exit Sub
          End If

        End If

        RaiseEvent OnInserVar(Me, New WDMVarsEventArgs(e.VarName, e.Bezeichnung, e.VarType))

      Else

        If mbShowVarTypes Then
          WdmVar = Nothing

          ' Matched case-sensitively, so only this exact spelling is treated as the checkbox.
          Select Case e.VarName
            Case "RAA$Vorsteuer"
              Dim abort As Boolean
              Using NeederrName As New frmUIGetMSKName()
                AddHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                abort = Not NeederrName.GetVariablenName(e.VarName, e.Bezeichnung, WDMDatenClass.VARTYPES.VAR_CHECKBOX, False)
                RemoveHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
              End Using
              If Not abort Then
                RaiseEvent OnInserVar(Me, New WDMVarsEventArgs(e.VarName, e.Bezeichnung, WDMDatenClass.VARTYPES.VAR_CHECKBOX))
                Exit Sub
              End If

            Case Else
              'Virtuelle Variablen
              Dim PfadLength As Integer = InStrRev(e.VarName, ".")

              If PfadLength > 0 Then
                Select Case Mid(e.VarName, PfadLength + 1)

                  Case "Vorsteuer", "Selbstbeteiligung", "HatSelbstbeteiligung", "IstImHandelRegister"

                    Dim abort As Boolean

                    Using NeededrName As New frmUIGetMSKName()
                      AddHandler NeededrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                      abort = Not NeededrName.GetVariablenName(e.VarName, e.Bezeichnung, WDMDatenClass.VARTYPES.VAR_CHECKBOX, False)
                      RemoveHandler NeededrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                    End Using
                    If Not abort Then
                      RaiseEvent OnInserVar(Me, New WDMVarsEventArgs(e.VarName, e.Bezeichnung, WDMDatenClass.VARTYPES.VAR_CHECKBOX))
                      Exit Sub
                    End If
                  Case Else
                    RaiseEvent OnInserVar(Me, New WDMVarsEventArgs(e.VarName, e.Bezeichnung, WDMDatenClass.VARTYPES.VAR_TEXT))
                    Exit Sub
                End Select
              Else
                RaiseEvent OnInserVar(Me, New WDMVarsEventArgs(e.VarName, e.Bezeichnung, WDMDatenClass.VARTYPES.VAR_TEXT))

                Exit Sub
              End If

          End Select
        Else
          RaiseEvent OnInserVar(Me, New WDMVarsEventArgs(e.VarName, e.Bezeichnung, WDMDatenClass.VARTYPES.VAR_TEXT))
          Exit Sub

        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' The search form reports its closing here; the form is released and the search button, which
  ''' XpBtnVarSearch_Click disabled, is enabled again.
  ''' </summary>
  Private Sub frmChild_OnUnload(ByVal sender As Object, ByVal e As System.EventArgs) Handles frmChild.OnUnload
    frmChild.Dispose()
    frmChild = Nothing
    XpBtnVarSearch.Enabled = True
  End Sub

  ''' <summary>
  ''' Reports the first selected row: Text holds the variable name and sub-item 1 the description.
  ''' </summary>
  Private Sub lvwVars_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwVars.Click
    Dim sBezeichnung As String
    Dim sVarName As String
    sBezeichnung = lvwVars.SelectedItems(0).SubItems(1).Text
    sVarName = lvwVars.SelectedItems(0).Text
    RaiseEvent OnVarGotFocus(Me, New WDMVarsEventArgs(sVarName, sBezeichnung))
  End Sub

  ''' <summary>
  ''' Changes a variable's type in mWDM.Daten directly from the list. When the row reads as checked,
  ''' types 0, Betrag and multiline text become Betrag; any other type is refused with a message and
  ''' the row is unchecked. When it reads as unchecked, the variable becomes Text. Rows whose name
  ''' is not in Daten are ignored.
  ''' </summary>
  Private Sub lvwVars_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lvwVars.ItemCheck

    Dim WdmVar As WDMDatenClass = Nothing
    Dim li As ListViewItem
    li = lvwVars.Items(e.Index)
    If mWDM.Daten.ContainsKey(li.Text) Then
      WdmVar = CType(mWDM.Daten.Item(li.Text), WDMDatenClass)
    End If
    If WdmVar IsNot Nothing Then
      If li.Checked Then
        If CInt(WdmVar.VarTyp) = 0 OrElse WdmVar.VarTyp = WDMDatenClass.VARTYPES.VAR_BETRAG OrElse WdmVar.VarTyp = WDMDatenClass.VARTYPES.VAR_TEXT_MULTILINE Then
          WdmVar.VarTyp = WDMDatenClass.VARTYPES.VAR_BETRAG
          li.SubItems.Item(2).Text = "Betrag"

        Else
          li.Checked = False
          MsgBox("Eine Variable vom Datentyp '" & li.SubItems.Item(2).Text & "' kann nicht in eine Betrags-Variable umgewandelt werden.")

        End If
      Else
        WdmVar.VarTyp = WDMDatenClass.VARTYPES.VAR_TEXT
        li.SubItems.Item(2).Text = "Text"

      End If
    End If

  End Sub

  ''' <summary>
  ''' Validates a name typed into frmUIGetMSKName, and the first failing rule sets the message. The
  ''' rules, in order: no leading "&amp;" or "$"; no leading digit; no prefix reserved by a tab that
  ''' does not allow adding, compared without case; and no "RA?$" pattern. Only a name that passes
  ''' all rules is offered to the host through OnNewVar.
  ''' </summary>
  Private Sub m_frmUIGetMSKName_OnValidateVar(ByVal sender As Object, ByVal e As frmUIGetMSKName.ValidateVarEventArgs)
    Dim i As Integer

    e.IsValid = True
    If e.VarName.StartsWith("&") OrElse e.VarName.StartsWith("$") Then
      e.ErrorMsg = "Variablennamen dürfen nicht mit den Zeichen '&' oder '$' beginnen, da diese Zeichen zur Ausrichtung der WDM-Daten in Textbausteinen dienen." & vbCrLf & "Wählen Sie bitte einen Variablennamen ohne diese Zeichen."
      e.IsValid = False
    ElseIf IsNumeric(Strings.Left(e.VarName, 1)) Then
      e.ErrorMsg = "Variablennamen dürfen nicht mit Ziffern beginnen." & vbCrLf & "Wählen Sie bitte einen Variablennamen, der nicht mit einer Ziffer beginnt."
      e.IsValid = False
    End If

    If e.IsValid Then
      ' Example: a tab with prefix "KOA$" and AllowAddVars False rejects "koa$test", because both
      ' sides are uppercased before comparing.
      For i = 0 To mlNumTabs - 1
        If Not tVars(i).AllowAddVars Then
          Dim l As Int32
          l = Len(tVars(i).sVarPrefix)
          If l > 0 Then
            If UCase(Strings.Left(e.VarName, l)) = UCase(tVars(i).sVarPrefix) Then
              e.ErrorMsg = "Der Präfix " & tVars(i).sVarPrefix & " ist für " & tVars(i).sCaption & "-Variablen reserviert." & vbCrLf & "Wählen Sie bitte einen anderen Namen für diese Variable."
              e.IsValid = False
              Exit For
            End If
          End If
        End If
      Next i
    End If

    ' Example: "RAX$Foo" starts with "RA" and has "$" as its fourth character, so it is rejected;
    ' "RA$X" passes this test because its fourth character is "X".
    If e.IsValid AndAlso
        Len(e.VarName) >= 4 AndAlso e.VarName.StartsWith("RA") AndAlso Mid(e.VarName, 4, 1) = "$" Then
      e.ErrorMsg = "Variablennamen, die mit RA?$ beginnen, wobei das ? für ein beliebiges Zeichen steht, sind für eine spätere Erweiterung des WDMs reserviert." & vbCrLf & "Wählen Sie bitte einen anderen Namen für diese Variable."
      e.IsValid = False
    End If

    If e.IsValid AndAlso (Len(e.VarName) > 0) Then

      Dim blnAbbrechen As Boolean = False

      ' The host sees the name uppercased, matching how XpBtnNewVar_Click stores it.
      RaiseEvent OnNewVar(Me, New WDMVarsEventArgs(e.VarName.ToUpper, e.Bezeichnung, blnAbbrechen))
      e.IsValid = Not blnAbbrechen
    End If

  End Sub

  ''' <summary>
  ''' Deletes the selected variable of the current tab, if the tab allows adding. A blue node, one
  ''' in use, is refused with a message. A variable with VIRTUAL but not WDMVAR cannot be deleted.
  ''' Otherwise, if CanDeleteVar agrees, the variable is flagged DELETE in Daten and its node is
  ''' removed. The name is finally dropped from the temporary collection, which also covers new
  ''' variables not yet in Daten.
  ''' </summary>
  Private Sub LöschenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LöschenToolStripMenuItem.Click
    Dim sVarExtract As String
    Dim WdmVar As WDMDatenClass = Nothing
    Dim sAdresseSelected As Boolean

    Dim lTabNr As Integer = Me.tsVars.SelectedIndex
    If Not tVars(lTabNr).AllowAddVars Then
      Exit Sub
    End If

    With treeVars(lTabNr)
      If Not .SelectedNode Is Nothing Then
        With treeVars(lTabNr).SelectedNode

          sVarExtract = XMLTag(CStr(.Tag), "VarName").ToString
          If .ForeColor = Color.Blue Then
            MsgBox("Die Variable " & XMLTag(.Tag.ToString, "VarName", String.Empty).ToString & " wird in der aktuellen Maske benutzt und kann daher nicht gelöscht werden.", MsgBoxStyle.Information)
            Exit Sub
          End If

          If mWDM.Daten.ContainsKey(sVarExtract) Then
            WdmVar = CType(mWDM.Daten.Item(sVarExtract), WDMDatenClass)
          End If
          If Not WdmVar Is Nothing Then
            ' Example: status VIRTUAL or WDMVAR masks to both bits, which differs from VIRTUAL, so
            ' deletion continues; VIRTUAL alone matches and the handler returns.
            If (WdmVar.Status And (VARSTAT.VIRTUAL Or VARSTAT.WDMVAR)) = VARSTAT.VIRTUAL Then
              WdmVar = Nothing
              Exit Sub
            End If

            If WdmVar.VarTyp = WDMDatenClass.VARTYPES.VAR_ADRESSE Then
              'The Items in treeVars(lTabNr).Nodes are including adresse.Zahl();adresse.Fax and adresse.tel 
              sAdresseSelected = True
            End If

            If Me.mWDM.CanDeleteVar(sVarExtract, False, 0) Then
              ' The Daten entry stays and only gets the DELETE status bit; the node removal below
              ' is what the user sees.
              WdmVar.Status = WdmVar.Status Or VARSTAT.DELETE
              ' For an address variable, clicking one of its child lines removes the whole address
              ' group through the parent, while clicking the address itself removes that node.
              If sAdresseSelected Then
                If .Parent IsNot Nothing Then
                  'The user has clicked on Adresse.Nr
                  treeVars(lTabNr).Nodes.Remove(treeVars(lTabNr).SelectedNode.Parent)
                Else
                  'The user has clicked on Adresse...
                  treeVars(lTabNr).Nodes.Remove(treeVars(lTabNr).SelectedNode)
                End If

              Else
                treeVars(lTabNr).Nodes.Remove(treeVars(lTabNr).SelectedNode)
              End If


            End If

            WdmVar = Nothing

            If treeVars(lTabNr).CanFocus Then
              treeVars(lTabNr).Focus()
            End If
          End If
          m_colTempNewUserVars.Remove(sVarExtract)
        End With

      End If
    End With
  End Sub

  ''' <summary>
  ''' Lets the user change the description of the selected variable. The display text has the form
  ''' "description + Chr(160) + (NAME)", so the part before Chr(160) is offered for editing.
  ''' RenameVar returns True when the change is to be applied. Then Daten, the node text and any
  ''' temporary copy are updated.
  ''' </summary>
  Private Sub UmbenennenToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UmbenennenToolStripMenuItem.Click

    Dim sVarName As String
    Dim sText As String
    Dim WdmVar As WDMDatenClass = Nothing
    Dim blnAbbrechen As Boolean
    Dim PosShift As Integer

    Dim lTabNr As Integer = Me.tsVars.SelectedIndex
    If Not tVars(lTabNr).AllowAddVars Then
      Exit Sub
    End If

    With treeVars(lTabNr)
      If Not .SelectedNode Is Nothing Then
        With treeVars(0).SelectedNode

          sText = .Text
          PosShift = InStr(sText, Chr(160))
          If PosShift Then
            sText = Strings.Left(sText, PosShift - 1)
          End If
          sVarName = Me.XMLTag(CStr(.Tag), "VarName", String.Empty).ToString

          If mWDM.Daten.ContainsKey(sVarName) Then
            WdmVar = mWDM.Daten.Item(sVarName)
          End If
          If Not (WdmVar Is Nothing) Then
            ' Same rule as delete: a variable that is VIRTUAL and not WDMVAR cannot be renamed.
            If (WdmVar.Status And (VARSTAT.VIRTUAL Or VARSTAT.WDMVAR)) = VARSTAT.VIRTUAL Then
              WdmVar = Nothing
              Exit Sub
            End If

            Using RenameRead As New frmUIGetMSKName()
              AddHandler RenameRead.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
              blnAbbrechen = RenameRead.RenameVar(sVarName, sText)
              RemoveHandler RenameRead.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
            End Using

            If blnAbbrechen Then
              WdmVar.Beschreibung = sText
              Dim sAppendString As String = String.Empty
              ' An empty description leaves an empty node text; otherwise the "(NAME)" suffix is
              ' rebuilt so the name stays visible.
              If Len(sText) = 0 Then
                sAppendString = sText
              Else
                sAppendString = sText & Chr(160) & "(" & sVarName & ")"
              End If
              .Text = sAppendString
            End If

            ' New variables created in this control also live in m_colTempNewUserVars, and
            ' AddTempVars copies them back after reloads, so that copy gets the new description
            ' too.
            WdmVar = m_colTempNewUserVars.Item(sVarName)

            If Not WdmVar Is Nothing Then
              WdmVar.Beschreibung = sText
            End If
            WdmVar = Nothing
          End If
        End With

      End If

    End With
  End Sub
#End Region

#Region "Optionenbuttonfunktionen"
  ''' <summary>
  ''' Suffix for numbered participant names: 1 gives "" and any larger number gives its digits, so i
  ''' = 1 and i = 2 produce "RAA$Mandant" and "RAA$Mandant2".
  ''' </summary>
  Private Function GibNummerierung(ByVal i As Integer) As String
    Return IIf(i > 1, i, String.Empty).ToString
  End Function

  ''' <summary>
  ''' Relabels the participant nodes of the second tab for the client/opponent wording: nine client
  ''' and nine opponent entries, eighteen further participants, six authorities and the input-tax
  ''' flag. Opponents are enabled again in case optBezeichnung1 grayed them.
  ''' </summary>
  Private Sub optBezeichnung0_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBezeichnung0.CheckedChanged

    'Beteiligte als 'Mandant', Gegner als Gegner
    Dim i As Integer

    Me.Cursor = Cursors.WaitCursor
    If optBezeichnung0.Checked Then
      For i = 1 To 9
        BeteiligteUmbenennenMitClone("RAA$Mandant" & GibNummerierung(i), "Auftraggeber Nr. " & i.ToString)
      Next i
      For i = 1 To 9
        BeteiligteUmbenennenMitClone("RAA$Gegner" & GibNummerierung(i), "Gegner Nr. " & i.ToString)
        BeteiligteEnable("RAA$Gegner" & GibNummerierung(i), True)
      Next i
      For i = 1 To 18
        BeteiligteUmbenennenMitClone("RAA$WeitereBeteiligte" & GibNummerierung(i), "Weiterer Beteiligter Nr. " & i.ToString("#0"))
      Next i
      For i = 1 To 6
        BeteiligteUmbenennenMitClone("RAA$BehoerdenGerichte" & GibNummerierung(i), "Behörde/Gericht Nr. " & i.ToString)
      Next i
      BeteiligteUmbenennenMitClone("RAA$Vorsteuer", "Auftraggeber vorsteuerabzugsfähig")
    End If
    Me.Cursor = Cursors.Default

  End Sub

  ''' <summary>
  ''' Participant wording: clients become "Beteiligter", and the nine opponent nodes are grayed and
  ''' collapsed, which makes treeVars_DblClick ignore them.
  ''' </summary>
  Private Sub optBezeichnung1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBezeichnung1.CheckedChanged

    'Beteiligte als 'Beteiligter', Gegner: disabled
    Dim i As Integer

    Me.Cursor = Cursors.WaitCursor
    If optBezeichnung1.Checked Then
      'Umbenennung 'Beteiligter Nr. ... ? 
      For i = 1 To 9
        BeteiligteUmbenennenMitClone("RAA$Mandant" & GibNummerierung(i), "Beteiligter Nr. " & i.ToString)
      Next i
      For i = 1 To 9
        BeteiligteEnable("RAA$Gegner" & GibNummerierung(i), False)
      Next i
      For i = 1 To 18
        BeteiligteUmbenennenMitClone("RAA$WeitereBeteiligte" & GibNummerierung(i), "Weiterer Beteiligter Nr. " & i.ToString("#0"))
      Next i
      For i = 1 To 6
        BeteiligteUmbenennenMitClone("RAA$BehoerdenGerichte" & GibNummerierung(i), "Behörde/Gericht (Grundbuch/HR) Nr. " & i.ToString)
      Next i
      BeteiligteUmbenennenMitClone("RAA$Vorsteuer", "Beteiligter Nr. 1 vorsteuerabzugsfähig")
    End If
    Me.Cursor = Cursors.Default

  End Sub

  ''' <summary>
  ''' Debtor/creditor wording: clients become "Schuldner", opponents become "Gläubiger" and are
  ''' enabled again.
  ''' </summary>
  Private Sub optBezeichnung2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optBezeichnung2.CheckedChanged

    'Beteiligte als 'Schuldner', Gegner als 'Gläubiger'
    Dim i As Integer

    Me.Cursor = Cursors.WaitCursor
    If optBezeichnung2.Checked Then
      'Umbenennung Mandant.Name = 'Schuldner(Bezeichnung) Nr. 1|2|3
      For i = 1 To 9
        BeteiligteUmbenennenMitClone("RAA$Mandant" & GibNummerierung(i), "Schuldner Nr. " & i.ToString)
      Next i
      'Umbenennung  Gegner.Name = 'Gläubiger' Nr. ... ?

      For i = 1 To 9
        BeteiligteUmbenennenMitClone("RAA$Gegner" & GibNummerierung(i), "Gläubiger Nr. " & i.ToString)
        BeteiligteEnable("RAA$Gegner" & GibNummerierung(i), True)
      Next i

      For i = 1 To 18
        BeteiligteUmbenennenMitClone("RAA$WeitereBeteiligte" & GibNummerierung(i), "Weiterer Beteiligter Nr. " & i.ToString("#0"))
      Next i
      For i = 1 To 6
        BeteiligteUmbenennenMitClone("RAA$BehoerdenGerichte" & GibNummerierung(i), "Behörde/Gericht Nr. " & i.ToString)
      Next i
      BeteiligteUmbenennenMitClone("RAA$Vorsteuer", "Schuldner Nr. 1 vorsteuerabzugsfähig")

    End If
    Me.Cursor = Cursors.Default

  End Sub

  ''' <summary>
  ''' Looks up the uppercased key among the top-level nodes of every tree and enables or grays the
  ''' node and all its descendants. Any exception ends the loop silently, and DoEvents lets the
  ''' trees repaint before the next call.
  ''' </summary>
  Private Sub BeteiligteEnable(ByVal sBeteiligter As String, ByVal bEnable As Boolean)
    Dim Node As TreeNode
    Try
      For I As Integer = 0 To UBound(treeVars)
        If treeVars(I) Is Nothing = False Then
          treeVars(I).SuspendLayout()
          Node = treeVars(I).Nodes(UCase(sBeteiligter))
          If Not Node Is Nothing Then
            NodeEnable(Node, bEnable)
          End If
          treeVars(I).ResumeLayout()
        End If
      Next I
    Catch ex As Exception

    End Try
    Application.DoEvents()

  End Sub

  ''' <summary>
  ''' Changes the text of one top-level node in treeVars(1), the second tab. The node is cloned,
  ''' removed, and the clone is reinserted at the old index with the new text, so the key, tag and
  ''' children carry over. A missing name makes Node Nothing, and the exception is swallowed, so the
  ''' call does nothing.
  ''' </summary>
  Private Sub BeteiligteUmbenennenMitClone(ByVal sBeteiligter As String, ByVal sNeuerName As String)
    Dim NewNode As TreeNode
    Dim Node As TreeNode
    Try
      Node = treeVars(1).Nodes(UCase(sBeteiligter))

      Dim NodeIndex As Integer = Node.Index
      NewNode = CType(Node.Clone, TreeNode)
      treeVars(1).Nodes.Remove(Node)
      Node = Nothing
      NewNode.Text = sNeuerName
      treeVars(1).Nodes.Insert(NodeIndex, NewNode)

    Catch ex As Exception

    End Try

  End Sub


  ''' <summary>
  ''' Recursive, so the whole subtree follows. Enabling restores blue for bold, that is marked,
  ''' nodes and the default color for the others. Disabling collapses the node and grays it;
  ''' GrayText is the disabled marker that the double-click, collapse and expand handlers test.
  ''' </summary>
  Private Sub NodeEnable(ByVal Node As TreeNode, ByVal bEnable As Boolean)

    If Not Node Is Nothing Then
      With Node
        If bEnable Then
          If .NodeFont.Bold Then .ForeColor = Color.Blue Else .ForeColor = SystemColors.WindowText
        Else
          .Collapse()
          .ForeColor = SystemColors.GrayText
        End If
      End With
      If Node.Nodes.Count > 0 Then
        For Each ChildNode As TreeNode In Node.Nodes
          NodeEnable(ChildNode, bEnable)
        Next ChildNode
      End If
    End If

  End Sub

#End Region

#Region "Controls Click,..."

  ''' <summary>
  ''' Reports the selected node's VarName from its tag as the focused variable, with no description.
  ''' Clicks on an empty tree, or when no node is selected, are ignored.
  ''' </summary>
  Private Sub treeVars_Click(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeNodeMouseClickEventArgs)
    Dim PosShift As Integer
    Dim sText As String
    Dim lTabNr As Int32

    lTabNr = tsVars.SelectedIndex
    With treeVars(lTabNr)
      If .Nodes.Count = 0 Then Exit Sub
      If .SelectedNode Is Nothing Then Exit Sub

      sText = e.Node.Text
      PosShift = InStr(sText, Chr(160))
      If PosShift Then
        sText = Strings.Left(sText, PosShift - 1)
      End If


      RaiseEvent OnVarGotFocus(Me, New WDMVarsEventArgs(Me.XMLTag(.SelectedNode.Tag.ToString, "VarName", String.Empty).ToString, Nothing))
    End With

  End Sub

  ''' <summary>
  ''' When a node collapses, its direct children's state moves up to it: a child with a color other
  ''' than the default makes the parent blue, and a bold child makes the parent bold. Grayed, that
  ''' is disabled, nodes are left alone.
  ''' </summary>
  Private Sub treeVars_Collapse(ByVal sender As Object, ByVal e As TreeViewEventArgs)

    Dim Node As TreeNode, childNode As TreeNode

    Node = e.Node
    If Node.ForeColor <> SystemColors.GrayText Then
      childNode = Node.FirstNode
      While Not childNode Is Nothing
        If childNode.ForeColor <> SystemColors.WindowText Then Node.ForeColor = Color.Blue
        If childNode.NodeFont.Bold Then Node.NodeFont = New Font(Node.NodeFont, FontStyle.Bold)
        childNode = childNode.NextNode
      End While
    End If

  End Sub

  ''' <summary>
  ''' Inserts the selected variable, also reached through Enter in treeVars_KeyPress. Grayed nodes
  ''' and nodes without a VarName in their tag are ignored. On the first tab, a known real variable
  ''' keeps its type when that type is 2-3, 99-100 or address, and is text otherwise; a virtual-only
  ''' variable goes in as text. Elsewhere, and for names not in Daten, "RAA$Vorsteuer" and the four
  ''' dotted flag names become checkboxes and everything else text. ShowVarTypes decides whether the
  ''' dialog confirms first.
  ''' </summary>
  Private Sub treeVars_DblClick(ByVal sender As Object, ByVal e As EventArgs)
    Dim lTabNr As Int32
    Dim sVarName As String
    Dim sVarBez As String = Nothing
    Dim iVarType As WDMDatenClass.VARTYPES

    'Daten Object
    Dim wdmVar As WDMDatenClass
    Dim blnInsertVar As Boolean
    lTabNr = tsVars.SelectedIndex
    ' GrayText marks nodes disabled by NodeEnable, for example opponents under the participant
    ' wording.
    If treeVars(lTabNr).SelectedNode Is Nothing OrElse treeVars(lTabNr).SelectedNode.ForeColor = SystemColors.GrayText Then
      Exit Sub
    End If

    sVarName = Me.XMLTag(treeVars(lTabNr).SelectedNode.Tag.ToString, "VarName", String.Empty).ToString()

    ' Group nodes carry an empty VarName (see CreateNode_New), so double-clicking a group inserts
    ' nothing.
    If Len(sVarName) < 1 Then Exit Sub

    If WDM.Daten.ContainsKey(sVarName) Then
      wdmVar = CType(mWDM.Daten.Item(sVarName), WDMDatenClass)
      sVarBez = wdmVar.Beschreibung
      With treeVars(lTabNr).SelectedNode
        If lTabNr = 0 Then
          ' Only VIRTUAL set, WDMVAR clear: inserted as plain text without asking.
          If (wdmVar.Status And (VARSTAT.VIRTUAL Or VARSTAT.WDMVAR)) = VARSTAT.VIRTUAL Then
            iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
            blnInsertVar = True
          Else
            If Not wdmVar Is Nothing Then

              Select Case wdmVar.VarTyp
                Case 2 To 3, 99 To 100, WDMDatenClass.VARTYPES.VAR_ADRESSE
                  iVarType = wdmVar.VarTyp
                Case Else
                  iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
              End Select

              wdmVar = Nothing
            End If
            If Me.mbShowVarTypes Then
              Using NeederrName As New frmUIGetMSKName()
                AddHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                blnInsertVar = NeederrName.GetVariablenName(sVarName, sVarBez, iVarType, False)
                RemoveHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
              End Using
            Else
              iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
              blnInsertVar = True
            End If
          End If
        Else
          wdmVar = Nothing
          If Me.mbShowVarTypes Then
            If sVarName = "RAA$Vorsteuer" Then
              Using NeederrName As New frmUIGetMSKName()
                AddHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                blnInsertVar = NeederrName.GetVariablenName(sVarName, sVarBez, WDMDatenClass.VARTYPES.VAR_CHECKBOX, False)
                RemoveHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
              End Using
              iVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX
            Else
              Dim PfadLength As Integer = InStrRev(sVarName, ".")
              If PfadLength > 0 Then
                Select Case Mid(sVarName, PfadLength + 1)

                  Case "Vorsteuer", "Selbstbeteiligung", "HatSelbstbeteiligung", "IstImHandelRegister"
                    Using NeederrName As New frmUIGetMSKName()
                      AddHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                      blnInsertVar = NeederrName.GetVariablenName(sVarName, sVarBez, WDMDatenClass.VARTYPES.VAR_CHECKBOX, False)
                      RemoveHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                    End Using
                    iVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX
                  Case Else
                    iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                    blnInsertVar = True
                End Select
              Else
                iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                blnInsertVar = True
              End If
            End If
          Else
            iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
            blnInsertVar = True

          End If
        End If
      End With
    Else
      wdmVar = Nothing
      If Me.mbShowVarTypes Then
        If sVarName = "RAA$Vorsteuer" Then
          Using NeederrName As New frmUIGetMSKName()
            AddHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
            blnInsertVar = NeederrName.GetVariablenName(sVarName, sVarBez, WDMDatenClass.VARTYPES.VAR_CHECKBOX, False)
            RemoveHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
          End Using
          iVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX
        Else
          Dim PfadLength As Integer = InStrRev(sVarName, ".")

          If PfadLength > 0 Then
            Select Case Mid(sVarName, PfadLength + 1)

              Case "Vorsteuer", "Selbstbeteiligung", "HatSelbstbeteiligung", "IstImHandelRegister"
                Using NeederrName As New frmUIGetMSKName()
                  AddHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                  blnInsertVar = NeederrName.GetVariablenName(sVarName, sVarBez, WDMDatenClass.VARTYPES.VAR_CHECKBOX, False)
                  RemoveHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
                End Using
                iVarType = WDMDatenClass.VARTYPES.VAR_CHECKBOX
              Case Else
                iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
                blnInsertVar = True
            End Select
          Else
            iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
            blnInsertVar = True

          End If
        End If
      Else
        iVarType = WDMDatenClass.VARTYPES.VAR_TEXT
        blnInsertVar = True
      End If
    End If

    ' After the host has handled the insert, a variable found in Daten that is not RAA$ or RAW$ is
    ' added or refreshed on the first tab. Like treats "$" literally, so "RAA$*" matches names
    ' that begin with those four characters.
    If blnInsertVar Then
      RaiseEvent OnInserVar(Me, New WDMVarsEventArgs(sVarName, sVarBez, iVarType))
      If mWDM.Daten.ContainsKey(sVarName) Then
        wdmVar = CType(mWDM.Daten.Item(sVarName), WDMDatenClass)
        If Not wdmVar Is Nothing Then
          With wdmVar
            If Not (.Name Like "RAA$*" Or .Name Like "RAW$*") Then
              AddVar(wdmVar)
            End If
          End With
        End If
      End If
    End If

  End Sub


  ''' <summary>
  ''' Reverses the blue and bold that treeVars_Collapse put on a parent, unless the node's own tag
  ''' has Bold=True from MarkVar. Example: a tag containing "&lt;Bold
  ''' Type=System.Boolean&gt;True&lt;/Bold&gt;" keeps the node bold and blue; a tag without a Bold
  ''' element reads the default False and is reset.
  ''' </summary>
  Private Sub treeVars_Expand(ByVal sender As Object, ByVal e As TreeViewEventArgs)

    Dim Node As TreeNode
    Node = e.Node
    If Node.ForeColor <> SystemColors.GrayText Then
      If Not CType(XMLTag(CStr(Node.Tag), "Bold", False), Boolean) Then

        Node.ForeColor = SystemColors.WindowText
        If Node.NodeFont.Bold Then
          Node.NodeFont = New Font(Node.NodeFont, Node.NodeFont.Style Xor FontStyle.Bold)
        End If
      End If

    End If

  End Sub

  ''' <summary>
  ''' Shortcuts for tabs that allow adding: Delete runs the delete menu handler, and the Apps key
  ''' without Shift opens the tree's context menu at the mouse position.
  ''' </summary>
  Private Sub treeVars_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
    Dim lTabNr As Int32

    lTabNr = tsVars.SelectedIndex

    With treeVars(lTabNr)
      If .Nodes.Count <> 0 Then
        If e.KeyCode = Keys.Delete Then
          If tVars(lTabNr).AllowAddVars Then
            Call LöschenToolStripMenuItem_Click(sender, e)
          End If
        ElseIf e.KeyCode = Keys.Apps Then
          If Not e.Shift Then
            If tVars(lTabNr).AllowAddVars AndAlso .ContextMenuStrip IsNot Nothing Then .ContextMenuStrip.Show(Control.MousePosition)
          End If
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Enter inserts the selected variable exactly like a double-click; Handled stops the tree from
  ''' processing the key further.
  ''' </summary>
  Private Sub treeVars_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Dim lTabNr As Int32
    lTabNr = tsVars.SelectedIndex


    With treeVars(lTabNr)
      If Not .Nodes.Count = 0 Then
        If e.KeyChar = ControlChars.Cr Then
          e.Handled = True
          Call treeVars_DblClick(sender, e)
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Reacts only to mouse presses inside the indentation area left of a node that has children.
  ''' Example: a node at level 1 with Indent 19 reacts for X values up to 38.
  ''' </summary>
  Private Sub treeVars_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
    Dim lTabNr As Int32
    Dim Node As TreeNode
    lTabNr = tsVars.SelectedIndex
    Node = treeVars(lTabNr).HitTest(e.Location).Node

    'ExpandCollapse Test siehe auch treeVars_Expand und treeVars_Collapse
    If Node IsNot Nothing AndAlso Node.Nodes.Count > 0 Then
      If e.X <= ((NodeLevel(Node) + 1) * treeVars(lTabNr).Indent) Then
        If Not Node Is Nothing Then
          If Node.Nodes.Count > 0 Then
            If Node.IsExpanded Then Node.Expand() Else Node.Collapse()
          End If
        End If
      End If
    End If

  End Sub

  ''' <summary>
  ''' Owner-draw painting, active when parameter 60024 is on. Every call repaints a white background
  ''' over the tab strip and panel, draws all tab titles in black, and frames the display area in
  ''' white, whichever tab e.Index names.
  ''' </summary>
  Private Sub tsVars_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles tsVars.DrawItem
    'städt. Theme nachzeichnen
    Dim g As Graphics = e.Graphics
    Dim img As Image
    Dim tabp As TabPage
    tabp = Me.tsVars.TabPages(e.Index)

    img = My.Resources.White

    g.DrawImage(img, 0, 0, Me.Width, Me.tsVars.Height + Me.Panel1.Height)

    For j As Integer = 0 To tsVars.TabPages.Count - 1
      Dim tspTitle As String = Me.tsVars.TabPages.Item(j).Text
      Me.tsVars.TabPages.Item(j).BorderStyle = BorderStyle.FixedSingle
      Dim mPen As Pen
      Dim tspTitleBrush As Brush
      mPen = New Pen(Color.White)
      tspTitleBrush = New SolidBrush(Color.Black)

      Dim myTabRect As Rectangle = Me.tsVars.GetTabRect(j)
      Dim myTitleRect As RectangleF = Me.tsVars.GetTabRect(j)

      ' Title box shifted 2 pixels down and widened by 6 so the text sits inside the tab.
      myTitleRect.Y = myTitleRect.Y + 2
      myTitleRect.Width = myTitleRect.Width + 6

      g.DrawString(tspTitle, Me.tsVars.Font, tspTitleBrush, myTitleRect)

      myTabRect.Y = myTabRect.Y - 2

      Dim hRect As Rectangle = Me.tsVars.DisplayRectangle
      hRect.Height = hRect.Height - 2

      g.DrawRectangle(mPen, hRect)
      Me.tsVars.TabPages.Item(j).BackColor = Color.White
      Me.tsVars.Appearance = TabAppearance.Normal
    Next

  End Sub

  ''' <summary>
  ''' Records the current tab, sets the new-variable button from the tab's AllowAddVars combined
  ''' with AllowNewVars, and disables printing while the search tab is shown.
  ''' </summary>
  Private Sub tsVars_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsVars.SelectedIndexChanged
    ' Variable OnPool tabellenabhängig setzen
    m_lCurTab = tsVars.SelectedIndex

    If (Me.m_Suche And WDMClass.EnumSuche.Suche_Tab) = WDMClass.EnumSuche.Suche_Tab Then

      If m_lCurTab <> tsVars.SelectedIndex Then
        'tag is not selected
        Me.XpBtnNewVar.Enabled = tVars(m_lCurTab).AllowAddVars And m_bAllowNewVars
        If Me.tsVars.Visible And Me.tsVars.Enabled Then
          Me.tsVars.Focus()
        End If
      End If
    Else
      ' tVars is indexed by tab position, so a tab without a tVars entry fails here; AddTab keeps
      ' the two in step.
      Me.XpBtnNewVar.Enabled = tVars(m_lCurTab).AllowAddVars And m_bAllowNewVars
      If Me.tsVars.Visible And Me.tsVars.Enabled Then
        Me.tsVars.Focus()
      End If
    End If

    ' Printing is disabled on the search tab, since it has no variable tree to list.
    If tsVars.GetTabPageIndex("Suche") <> -1 _
        AndAlso tsVars.SelectedIndex = tsVars.GetTabPageIndex("Suche") Then

      Me.XpBtnVarPrint.Enabled = False

    Else
      Me.XpBtnVarPrint.Enabled = True
    End If

  End Sub

  Private Sub WDMVars_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.GotFocus

  End Sub


  ''' <summary>
  ''' Key events of the control itself are passed on to the host, with the control as sender.
  ''' </summary>
  Private Sub WDMVars_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
    RaiseEvent OnKeyDown(Me, e)

  End Sub

  Private Sub WDMVars_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
    RaiseEvent OnKeyPress(Me, e)

  End Sub

  ''' <summary>
  ''' The Static flag belongs to this instance, so the list columns are auto-sized once, on the
  ''' first paint in VarTypeChangeMode.
  ''' </summary>
  Private Sub WDMVars_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
    Static bColumnsResized As Boolean
    If mbVarTypeChangeMode = True Then
      If Not (bColumnsResized) Then
        bColumnsResized = True
        ResizeColumns()
      End If
    End If
  End Sub

  ''' <summary>
  ''' Asks for a new variable's name, description and type through the dialog, with validation, and
  ''' adds it to the current tab. It is also recorded in m_colTempNewUserVars with status UNKNOWN so
  ''' that AddTempVars can restore it into Daten after FillTree reloads, and finally the host gets
  ''' OnInserVar.
  ''' </summary>
  Private Sub XpBtnNewVar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpBtnNewVar.Click
    'Neue Variable
    Dim VarName As String
    Dim Bez As String
    Dim sPrefix As String
    Dim Typ As WDMDatenClass.VARTYPES
    Dim bResult As Boolean = False

    VarName = Nothing
    Bez = Nothing

    If Not mbShowVarTypes Then
      Typ = WDMDatenClass.VARTYPES.VAR_UNDEFINED
    Else
      If Typ = WDMDatenClass.VARTYPES.VAR_CHECKBOX Then
        Typ = WDMDatenClass.VARTYPES.VAR_TEXT
      End If

    End If
    ' Without shown types, the dialog receives VAR_UNDEFINED as the starting type.
    If Not mbShowVarTypes Then
      Typ = WDMDatenClass.VARTYPES.VAR_UNDEFINED
    End If

    Using NeederrName As New frmUIGetMSKName()
      AddHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
      bResult = NeederrName.GetVariablenName(VarName, Bez, Typ, True)
      RemoveHandler NeederrName.OnValidateVar, AddressOf m_frmUIGetMSKName_OnValidateVar
    End Using

    If bResult Then
      ' Names are uppercased so that node keys, GetNode lookups and the tag's VarName all agree.
      VarName = UCase(VarName)
      Dim anodes As TreeNodeCollection = Me.treeVars(Me.tsVars.SelectedIndex).Nodes
      Dim anode As TreeNode

      ' Address variables get expand and collapse images because CreateNode_New later hangs their
      ' sub-lines (number, fax, phone) below them.
      If Typ = WDMDatenClass.VARTYPES.VAR_ADRESSE Then
        anode = anodes.Add(VarName, Bez, "Plus")
        anode.StateImageKey = "Minus"
      Else
        If Len(Bez) = 0 Then
          anode = anodes.Add(UCase(VarName), Bez)
        Else

          ' Same display format as AddNode_New, "description + Chr(160) + (NAME)", so the rename
          ' handler can cut the text at Chr(160).
          anode = anodes.Add(UCase(VarName), Bez & Chr(160) & "(" & VarName & ")")
        End If
      End If
      sPrefix = CStr(anode.Tag)
      If sPrefix Is Nothing Then sPrefix = String.Empty
      ' A fresh node's Tag is empty, so the tag becomes just the VarName element, copied from
      ' sValueString on the next line.
      Me.XMLTag(sPrefix, "VarName") = VarName
      anode.Tag = sValueString
      anodes = Nothing
      m_colTempNewUserVars.Add(VarName, Bez, Typ, "", VARSTAT.UNKNOWN)
      RaiseEvent OnInserVar(Me, New WDMVarsEventArgs(VarName, Bez, Typ))
    End If

  End Sub

  Private Sub XpBtnVarPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpBtnVarPrint.Click
    RaiseEvent OnPrintVarList(Me, e)
  End Sub

  ''' <summary>
  ''' Opens the search form with the WDM data, the printer and the parent form, and disables the
  ''' button until frmChild_OnUnload enables it again.
  ''' </summary>
  Private Sub XpBtnVarSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles XpBtnVarSearch.Click
    'GeT VarNames for search
    Using mfrm As New frmVarSearch()
      mfrm.DoVarSearch(mWDM, mRPrinter, CType(Me.Parent, Form))

      XpBtnVarSearch.Enabled = False
    End Using
  End Sub
#End Region

#Region "Private Methods"

  ''' <summary>
  ''' Creates the tracer lazily; FillTree disposes it in its Finally block, so each FillTree run
  ''' gets a fresh one.
  ''' </summary>
  Private Sub InitTrace()
    If oTrace Is Nothing Then
      'Create Trace Utility Class
      oTrace = New galvolin.common.xptrace.XPTrace("WDMVars", galvolin.common.contracts.XPtraceAssemblyDebug.WDMVars)
    End If
  End Sub

  ''' <summary>
  ''' Adds a data variable to the first tab. The description is passed only when it differs from the
  ''' name, ignoring case, so a variable "AKTENZ" described as "aktenz" shows its name alone.
  ''' </summary>
  Private Sub AddVar(ByRef WDMVar As WDMDatenClass)
    With WDMVar
      If UCase(.Name) <> UCase(.Beschreibung) Then
        AddVar(0, .Name, .Beschreibung)
      Else
        AddVar(0, .Name)
      End If
    End With

  End Sub

  ''' <summary>
  ''' Rebuilds the first tab's tree for the selected pool and mask. It reloads the pool's data, lets
  ''' the host act through OnBeforeFillPoolMaskTree, then adds every variable, or for a single mask
  ''' only those that are Used or found by IsVarInMaske. RAA$ and RAW$ names are excluded.
  ''' Afterwards it sorts every tree and reports OnVars with the pool and mask id, or -1. On an
  ''' error it reports through BE_Lib.GenerateError and leaves the tree empty.
  ''' </summary>
  Private Sub FillTree()

    ' dim declarations
    Dim WdmVar As WDMDatenClass
    Dim sMaskBez As String
    Dim oMaske As WDMMaskenClass = Nothing
    Dim lPool As Integer
    Dim lDummy As Integer

    Me.Cursor = Cursors.WaitCursor
    Try

      Me.LockTree(True)
      Me.treeVars(0).Nodes.Clear()

      ' A disabled mask combo means "Alle", or a refill triggered during m_ShowMasken, so the tree
      ' is left cleared.
      If Not cmbMasken.Enabled Then
        LockTree(False)
        Me.Cursor = Cursors.Default
        Exit Sub
      End If

      If Me.cmbPools.SelectedIndex = -1 Then
        LockTree(False)
        Me.Cursor = Cursors.Default
        Exit Sub
      End If

      Me.InitTrace()
      lPool = CInt(CType(Me.cmbPools.Items(Me.cmbPools.SelectedIndex), galvolin.ui.XPComfoItem).ItemData)
      If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "GetDaten for " & lPool.ToString())
      Me.mWDM.GetDaten(lPool, "")

      ' Temporary user variables go into Daten before the listing when "Alle" or the current mask
      ' (prefix Chr(183)) is selected, so they appear in the tree. For any other mask they are
      ' added after the listing (see below), so Daten holds them but the tree does not show them.
      If Me.cmbMasken.SelectedIndex = 0 OrElse Me.cmbMasken.Text.StartsWith(Chr(183)) Then
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "AddTempVars")
        lDummy = AddTempVars()
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", lDummy.ToString() & " vars added")
      Else
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "do not AddTempVars")
      End If

      If Me.cmbMasken.SelectedIndex = 0 Then
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "RaiseEvent", "OnBeforeFillPoolMaskTree")
        RaiseEvent OnBeforeFillPoolMaskTree(Me, New WDMVarsEventArgs(lPool))
      Else
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "cmbMasken.Text = ", Me.cmbMasken.Text)
        ' Strips the two-character prefix from m_ShowMasken and keeps the text up to the first
        ' space as the mask name. Example: "· KLAGE - Klageschrift" gives "KLAGE - Klageschrift"
        ' and then "KLAGE", which is looked up uppercased in mWDM.Masken.
        sMaskBez = Mid(cmbMasken.Text, 3)
        lDummy = InStr(sMaskBez, " ")
        If lDummy > 0 Then
          sMaskBez = Strings.Left(sMaskBez, lDummy - 1)
        End If
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "mask corrected = " & sMaskBez)
        oMaske = mWDM.Masken(sMaskBez.ToUpper)
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "MaskID = " & oMaske.MaskenId.ToString())
        RaiseEvent OnBeforeFillPoolMaskTree(Me, New WDMVarsEventArgs(lPool, oMaske.MaskenId))
      End If

      If Me.cmbMasken.SelectedIndex = 0 Then
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "AddVars all")
        For Each WdmVar In Me.mWDM.Daten.Values
          With WdmVar
            If Not (.Name Like "RAA$*" Or .Name Like "RAW$*") Then
              AddVar(WdmVar)
            End If
          End With
        Next
      Else
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "BeginIsVarInMaskeCheck")
        ' The IsVarInMaske calls run between BeginIsVarInMaskeCheck and EndIsVarInMaskeCheck,
        ' which WDMClass requires as a bracket.
        Me.mWDM.BeginIsVarInMaskeCheck()
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "AddVars mWDM")
        For Each WdmVar In Me.mWDM.Daten.Values
          With WdmVar
            If Not (.Name Like "RAA$*" Or .Name Like "RAW$*") Then
              If .Used Then
                AddVar(WdmVar)
              Else
                If Me.mWDM.IsVarInMaske(.Name, oMaske.MaskenId) Then
                  AddVar(WdmVar)
                End If
              End If
            End If
          End With
        Next
        Me.mWDM.EndIsVarInMaskeCheck()
      End If

      If Not Me.cmbMasken.SelectedIndex = 0 AndAlso Not Me.cmbMasken.Text.StartsWith(Chr(183)) Then
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "AddTempVars")
        lDummy = AddTempVars()
        If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", lDummy.ToString() & " vars added")
      End If

      ' Every tree is sorted, not only the first, so tabs filled from outside through AddVar are
      ' ordered as well.
      For lDummy = treeVars.GetLowerBound(0) To treeVars.GetUpperBound(0)
        If treeVars(lDummy) IsNot Nothing Then
          If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "SortNodes " & lDummy.ToString)
          SortNodes(Me.treeVars(lDummy).Nodes)
        End If
      Next


      Me.LockTree(False)

      If oMaske IsNot Nothing Then
        lDummy = oMaske.MaskenId
      Else
        lDummy = -1
      End If
      If Me.oTrace.RADebugFlag Then oTrace.Monitor("FillTree", "RaiseEvent", "OnVars(x," & lDummy.ToString() & ")")
      RaiseEvent OnVars(Me, New WDMVarsEventArgs(lPool, lDummy))
    Catch ex As Exception
      If Me.oTrace.RADebugFlag(galvolin.common.contracts.XPtraceSysDebug.Exeptions) Then oTrace.Monitor("FillTree", "Fehler", ex.Message)
      BE_Lib.GenerateError(Err.Number, "WDMVars.FillTree")
      Me.treeVars(0).Nodes.Clear()
    Finally
      ' The tracer is disposed on every exit, including the early returns above, which leave the
      ' Try block.
      If Me.oTrace IsNot Nothing Then
        oTrace.Dispose()
        oTrace = Nothing
      End If

      LockTree(False)
      Me.Cursor = Cursors.Default
    End Try

  End Sub

  ''' <summary>
  ''' Enables or disables only the first tab's tree, the one FillTree rebuilds.
  ''' </summary>
  Private Sub LockTree(ByVal bLock As Boolean)
    If Not treeVars(0) Is Nothing Then
      If bLock Then
        treeVars(0).Enabled = False
      Else
        treeVars(0).Enabled = True
      End If
    End If
  End Sub

  ''' <summary>
  ''' Lists only pools that have a registered default mask, labelled with their description and, for
  ''' a Referat above 0, " - Referat n"; pool "Zivil" with Referat 3 shows "Zivil - Referat 3". The
  ''' pool id is stored as ItemData. The first entry is selected, and the combo is disabled when it
  ''' is empty.
  ''' </summary>
  Private Sub FillPoolCombo()

    Dim i As Integer

    If Not mWDM Is Nothing Then
      cmbPools.Items.Clear()

      For Each Pool As WDMPoolClass In mWDM.PoolList.Values
        With cmbPools
          ' Pool nur hinzufügen, wenn es für ihn eine Standardmaske gibt
          i = lGetPoolDefaultMaskIndex(Pool.PoolId)
          If Not i = -1 Then
            i = .Add(Pool.Beschreibung & IIf(Pool.Referat > 0, " - Referat " & Pool.Referat, "").ToString)
            CType(.Items(i), galvolin.ui.XPComfoItem).ItemData = Pool.PoolId
          End If
        End With

      Next Pool
      If cmbPools.Items.Count > 0 Then
        cmbPools.SelectedIndex = 0
      End If
      cmbPools.Enabled = cmbPools.Items.Count > 0
    End If

  End Sub

  ''' <summary>
  ''' Resets the registry to a single entry with pool 0 and mask 0, so pool 0 counts as having mask
  ''' 0 as its default until AddMasken changes it.
  ''' </summary>
  Public Sub ClearMasken()
    ReDim m_tPoolDefaultMask(0)
  End Sub

  ''' <summary>
  ''' Depth counted by walking parents: a root node is 0 and its children are 1; treeVars_MouseDown
  ''' uses this to size the indentation hit area.
  ''' </summary>
  Public Function NodeLevel(ByVal Node As TreeNode) As Integer

    'Remark: ExpandCollapse Test siehe auch treeVars_Expand und treeVars_Collapse
    Dim Level As Integer = 0
    Dim nd As TreeNode = Node
    Do While Not nd.Parent Is Nothing
      nd = nd.Parent
      Level = Level + 1
    Loop
    Return Level
  End Function

  ''' <summary>
  ''' Wraps a key that survives a round trip through Val unchanged in underscores: "12" becomes
  ''' "_12_", while "12a" or "MANDANT" stay as they are.
  ''' </summary>
  Private Sub GetValidKey(ByRef KeyToBe As String)
    If CStr(Val(KeyToBe)) = KeyToBe Then KeyToBe = "_" & KeyToBe & "_"
  End Sub

  ''' <summary>
  ''' Places a variable in the tree according to its name and caption. The caption is split at its
  ''' last colon into a parent and a child caption. A dotted name hangs under the node for the part
  ''' before the first dot, with an extra middle level when that part has "!" in it. A name with "!"
  ''' but no dot hangs under the part before "!". A plain name hangs under a group node named by the
  ''' parent caption, if there is one, or at the root. An existing top-level node with the same key
  ''' is only relabelled.
  ''' </summary>
  Private Function CreateNode_New(ByVal Tree As TreeView, ByVal VarName As String, ByVal sCaption As String) As TreeNode
    CreateNode_New = Nothing
    Try
      Dim PosShift As Integer
      Dim NodeKey As String
      Dim VarRest As String
      Dim TypeRest As String
      Dim ParentKey As String
      Dim sParentCaption As String
      Dim sChildCaption As String
      Dim Node As TreeNode = GetNode(Tree, VarName)
      If Node Is Nothing Then

        If sCaption Is Nothing Then
          sCaption = String.Empty
        End If
        ' Example: "Mandant: Name" gives the parent caption "Mandant" and the child caption
        ' "Name"; a caption without a colon is used whole for the child.
        PosShift = sCaption.LastIndexOf(":")
        If PosShift > -1 Then
          sParentCaption = sCaption.Substring(0, PosShift).Trim()
          sChildCaption = sCaption.Substring(PosShift + 1).Trim()
        Else
          sParentCaption = String.Empty
          sChildCaption = sCaption
        End If

        PosShift = VarName.IndexOf(".")
        ' Example: "MANDANT.NAME" looks up or creates the root "MANDANT" captioned "Mandant", then
        ' adds the leaf keyed "MANDANT.NAME" with text "Name + Chr(160) + (MANDANT.NAME)".
        If PosShift > -1 Then
          ParentKey = VarName.Substring(0, PosShift)
          PosShift = ParentKey.IndexOf("!")
          ' Example: "ADRESSE!1.FAX" gives the parent "ADRESSE" and the type part "1", so a middle
          ' node keyed "ADRESSE!1" is found or created under ADRESSE and the leaf goes below it.
          If PosShift > -1 Then
            TypeRest = ParentKey.Substring(PosShift + 1)
            ParentKey = ParentKey.Substring(0, PosShift)
          Else
            TypeRest = String.Empty
          End If
          GetValidKey(ParentKey)
          Node = GetNodeUsingFind(Tree, ParentKey)
          If Node Is Nothing Then
            Node = AddNode_New(Tree, Nothing, ParentKey, String.Empty, sParentCaption)
          End If

          If Not String.IsNullOrEmpty(TypeRest) Then
            Dim ParentNodeNull As TreeNode = Node
            TypeRest = ParentKey & "!" & TypeRest
            GetValidKey(TypeRest)
            Node = GetNodeUsingFind(ParentNodeNull, TypeRest)
            If Node Is Nothing Then
              ' Child hinzufügen
              Node = AddNode_New(Tree, ParentNodeNull, TypeRest, String.Empty, sParentCaption)
            Else
              ' verborgene Adresse(x) Adresse.:(x), wenn Adresse.:x bereits vorhanden, anpassen.
              PosShift = Node.Text.IndexOf(Chr(160))

              If PosShift > -1 Then
                Node.Text = Node.Text.Substring(0, PosShift)
                Node.Tag = String.Empty
              End If
            End If
          End If

          NodeKey = VarName
          GetValidKey(NodeKey)
          Node = AddNode_New(Tree, Node, NodeKey, VarName, sChildCaption)
        Else
          ' Variable mit übergeordnetem Variablenname?
          PosShift = VarName.IndexOf("!")
          If PosShift > -1 Then
            TypeRest = VarName.Substring(PosShift + 1)
            VarRest = VarName.Substring(0, PosShift)
            GetValidKey(VarRest)
            Node = GetNodeUsingFind(Tree, VarRest)
            ' When the parent is missing, the new child gets an empty VarName and no name suffix;
            ' when the parent exists, the child carries the full name.
            If Node Is Nothing Then
              Dim ParentNodeNull As TreeNode = AddNode_New(Tree, Nothing, VarRest, String.Empty, sParentCaption)
              TypeRest = VarName
              GetValidKey(TypeRest)
              Node = AddNode_New(Tree, ParentNodeNull, TypeRest, String.Empty, sChildCaption)
            Else
              Dim ParentNodeNull As TreeNode = Node
              TypeRest = VarName
              GetValidKey(TypeRest)
              Node = AddNode_New(Tree, ParentNodeNull, TypeRest, VarName, sChildCaption)
            End If
          Else
            Dim ParentNodeNull As TreeNode
            ' Group nodes for captions are keyed by the caption text itself, so variables with the
            ' same parent caption share one group.
            If Not String.IsNullOrEmpty(sParentCaption) Then
              ' neuen übergeordneten Knoten hinzufügen (z.B. Anwalt/Verfahren, Anwalt/Gegner,  Madant/RA)
              VarRest = sParentCaption
              GetValidKey(VarRest)
              ParentNodeNull = GetNodeUsingFind(Tree, VarRest)
              If ParentNodeNull Is Nothing Then
                ParentNodeNull = AddNode_New(Tree, Nothing, VarRest, String.Empty, sParentCaption)
              End If
            Else
              ParentNodeNull = Nothing
            End If
            VarRest = VarName
            GetValidKey(VarRest)
            Node = AddNode_New(Tree, ParentNodeNull, VarRest, VarName, sChildCaption)
          End If
        End If
      Else
        ' Existing node: the text becomes the caption, or the bare name when the caption is blank,
        ' and the tag's VarName is rewritten.
        If Len(LTrim(sCaption)) = 0 Then
          Node.Text = VarName
        Else
          Node.Text = sCaption
        End If
        NodeKey = Node.Tag
        If NodeKey Is Nothing Then NodeKey = String.Empty
        Me.XMLTag(NodeKey, "VarName") = VarName
        Node.Tag = sValueString
      End If
      CreateNode_New = Node
      Node = Nothing
    Catch ex As Exception
      ' Errors are reported through BE_Lib.GenerateError, and the function then returns Nothing.
      BE_Lib.GenerateError(Err.Number, "WDMVars.CreateNode_New")
    End Try
  End Function

  ''' <summary>
  ''' Looks up a top-level node by its uppercased key; the collection's string indexer returns
  ''' Nothing for an unknown key, and exceptions also yield Nothing.
  ''' </summary>
  Private Function GetNode(ByVal Tree As TreeView, ByVal sKey As String) As TreeNode
    GetNode = Nothing
    Try
      GetNode = Tree.Nodes.Item(UCase(sKey))
    Catch
    End Try

  End Function

  ''' <summary>
  ''' Top-level search only, because searchAllChildren is False; the first match is returned.
  ''' </summary>
  Private Function GetNodeUsingFind(ByVal Tree As TreeView, ByVal sKey As String) As TreeNode
    GetNodeUsingFind = Nothing
    Try
      Dim tna() As TreeNode

      tna = Tree.Nodes.Find(sKey, False)
      If (tna IsNot Nothing) AndAlso (tna.Length > 0) Then
        Return tna(LBound(tna))
      End If

    Catch
    End Try
  End Function

  ''' <summary>
  ''' Searches the whole subtree below the given node, because searchAllChildren is True, and
  ''' returns the first match.
  ''' </summary>
  Private Function GetNodeUsingFind(ByVal ParentTreeNode As TreeNode, ByVal sKey As String) As TreeNode
    GetNodeUsingFind = Nothing
    Try
      Dim tna() As TreeNode

      tna = ParentTreeNode.Nodes.Find(sKey, True)
      If (tna IsNot Nothing) AndAlso (tna.Length > 0) Then
        Return tna(LBound(tna))
      End If
    Catch
    End Try
  End Function

  ''' <summary>
  ''' Same text and tag rules as AddNode_New, without setting the node font or replacing a Nothing
  ''' tag.
  ''' </summary>
  Private Function AddNode(ByVal Tree As TreeView, ByVal ParentNode As TreeNode, ByVal sKey As String, ByVal VarName As String, ByVal Beschreibung As String) As TreeNode
    Dim Node As TreeNode, NodeKey As String

    If Len(LTrim(Beschreibung)) = 0 Then
      Beschreibung = VarName
    Else
      If Len(VarName) > 0 Then
        Beschreibung = Beschreibung & Chr(160) & "(" & VarName & ")"
      Else
        If VarName Is Nothing Then
          VarName = String.Empty

        End If
      End If
    End If
    If ParentNode Is Nothing Then
      Node = Tree.Nodes.Add(UCase(sKey), Beschreibung)
    Else
      Node = ParentNode.Nodes.Add(UCase(sKey), Beschreibung)
      ParentNode.ImageKey = "Plus"
      ParentNode.StateImageKey = "Minus"
    End If
    'Tag has to be a unique Int32 assigned to this variable, in WDM additionally used to find the parent variable for KOA$'s with same-named parents. 
    NodeKey = Node.Tag
    If NodeKey Is Nothing Then NodeKey = String.Empty
    Me.XMLTag(NodeKey, "VarName") = VarName
    Node.Tag = sValueString


    AddNode = Node
  End Function

  ''' <summary>
  ''' Creates a node keyed by the uppercased sKey. Its text is the description followed by Chr(160)
  ''' and the name in parentheses, or the bare name when the description is blank. A parent gets
  ''' expand and collapse image keys. Example: sKey "mandant.name", name "MANDANT.NAME" and
  ''' description "Name" give the key "MANDANT.NAME" and the text "Name + Chr(160) +
  ''' (MANDANT.NAME)".
  ''' </summary>
  Private Function AddNode_New(ByVal Tree As TreeView, ByVal ParentNode As TreeNode, ByVal sKey As String, ByVal VarName As String, ByVal Beschreibung As String) As TreeNode
    Dim NodeKey As String

    If Len(LTrim(Beschreibung)) = 0 Then
      Beschreibung = VarName
    Else
      If Len(VarName) > 0 Then
        Beschreibung = Beschreibung & Chr(160) & "(" & VarName & ")"
      ElseIf VarName Is Nothing Then
        VarName = String.Empty
      End If
    End If
    If ParentNode Is Nothing Then
      AddNode_New = Tree.Nodes.Add(UCase(sKey), Beschreibung)
    Else
      AddNode_New = ParentNode.Nodes.Add(UCase(sKey), Beschreibung)
      ParentNode.ImageKey = "Plus"
      ParentNode.StateImageKey = "Minus"
    End If
    'Tag has to be a unique Int32 assigned to this variable, in WDM additionally used to find the parent variable for KOA$'s with same-named parents. 
    NodeKey = AddNode_New.Tag
    If NodeKey Is Nothing Then NodeKey = String.Empty
    ' A new node's tag is empty, so it receives just the VarName element; group nodes get an empty
    ' VarName.
    Me.XMLTag(NodeKey, "VarName") = VarName
    AddNode_New.Tag = sValueString
    If AddNode_New.Tag Is Nothing Then AddNode_New.Tag = String.Empty
    ' TreeNode.NodeFont is Nothing until it is set, and ResetMarkedVars, MarkVar,
    ' treeVars_Collapse and NodeEnable read NodeFont.Bold; setting the tree's font here gives them
    ' a font to read.
    AddNode_New.NodeFont = AddNode_New.TreeView.Font

  End Function

  ''' <summary>
  ''' "&amp;" is escaped first so the entities added afterwards are not escaped again; the other
  ''' characters are escaped only when bExtended is set. Example: "A&amp;B" becomes "A&amp;amp;B".
  ''' </summary>
  Private Function StringToXML(ByVal sXML As String, Optional ByVal bExtended As Boolean = False) As String
    sXML = Replace(sXML, "&", "&amp;")
    If bExtended Then
      sXML = Replace(sXML, "<", "&lt;")
      sXML = Replace(sXML, ">", "&gt;")
      sXML = Replace(sXML, Chr(34), "&quot;")
      sXML = Replace(sXML, "'", "&apos;")
      sXML = Replace(sXML, "`", "&#96;")
      sXML = Replace(sXML, "´", "&#180;")
    End If
    StringToXML = sXML
  End Function

  ''' <summary>
  ''' Reverses all seven entities that StringToXML can produce; for example, "A&amp;amp;B" becomes
  ''' "A&amp;B".
  ''' </summary>
  Private Function XMLtoString(ByVal sXMLText As String) As String
    XMLtoString = Replace(Replace(Replace(Replace(Replace(Replace(Replace(sXMLText, "&amp;", "&"), "&lt;", "<"), "&gt;", ">"), "&quot;", Chr(34)), "&apos;", "'"), "&#96;", "`"), "&#180;", "´")
  End Function

  ''' <summary>
  ''' Copies each temporary user variable into mWDM.Daten when Daten has no entry, or only an empty
  ''' one, under that name, and returns how many were added; FillTree logs that count.
  ''' </summary>
  Private Function AddTempVars() As Int32

    AddTempVars = 0
    For Each WdmVar As WDMDatenClass In m_colTempNewUserVars.Values
      If Not mWDM.Daten.ContainsKey(WdmVar.Name) OrElse mWDM.Daten.Item(WdmVar.Name) Is Nothing Then
        mWDM.Daten.Add(WdmVar.Name, WdmVar.Beschreibung, WdmVar.VarTyp, WdmVar.Status.ToString, VARSTAT.UNKNOWN)
        AddTempVars = AddTempVars + 1
      End If
      WdmVar = Nothing
    Next

  End Function
#End Region

  ''' <summary>
  ''' Shadows the base Refresh, so only calls made through a WDMVars reference start the timer; the
  ''' tree is refilled on the next tick, after the repaint.
  ''' </summary>
  Public Shadows Sub Refresh()
    MyBase.Refresh()
    tmrCallBack.Start()
  End Sub

  ''' <summary>
  ''' Stopped first so one Refresh call leads to a single FillTree.
  ''' </summary>
  Private Sub tmrCallBack_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrCallBack.Tick
    tmrCallBack.Stop()
    FillTree()
  End Sub

  ''' <summary>
  ''' Sorts one level of nodes in place by comparing normalized texts, each position against every
  ''' later one. Children are not sorted; FillTree calls this for each tree's root collection.
  ''' Ascending swaps a pair when the first text compares greater.
  ''' </summary>
  Public Sub SortNodes(ByVal NodesCollection As TreeNodeCollection, Optional ByVal Ascending As Boolean = True)

    Dim FirstNode As TreeNode, SecondNode As TreeNode
    Dim SecondNodeIndex As Integer, CompareResult As Integer
    Dim FirstNodeTextNormalized As String, SecondNodeTextNormalized As String

    For I As Integer = 0 To NodesCollection.Count
      SecondNodeIndex = NodesCollection.Count

      While SecondNodeIndex > I

        SecondNodeIndex = SecondNodeIndex - 1

        FirstNode = NodesCollection.Item(I)
        SecondNode = NodesCollection.Item(SecondNodeIndex)

        FirstNodeTextNormalized = NodeTextNormalize(FirstNode.Text)
        SecondNodeTextNormalized = NodeTextNormalize(SecondNode.Text)
        CompareResult = FirstNodeTextNormalized.CompareTo(SecondNodeTextNormalized)

        If Ascending AndAlso (CompareResult > 0) OrElse
          Not Ascending AndAlso (CompareResult < 0) Then
          NodesCollection.Remove(FirstNode)
          NodesCollection.Remove(SecondNode)
          NodesCollection.Insert(I, SecondNode)
          NodesCollection.Insert(SecondNodeIndex, FirstNode)
        End If

      End While

    Next

  End Sub

  ''' <summary>
  ''' Pads the first number in the text to three digits and drops everything after that number, so
  ''' "Gegner Nr. 10" becomes "Gegner Nr. 010" and sorts after "Gegner Nr. 2", which becomes "Gegner
  ''' Nr. 002". Text without digits is returned unchanged.
  ''' </summary>
  Private Function NodeTextNormalize(ByVal sNodeText As String) As String
    Dim NumbersBaseArray() As Char = {"0"c, "1"c, "2"c, "3"c, "4"c, "5"c, "6"c, "7"c, "8"c, "9"c}

    Dim FirstNumberPosition As Integer = sNodeText.IndexOfAny(NumbersBaseArray)

    If FirstNumberPosition >= 0 Then
      ' The Node has at least one Digit

      NodeTextNormalize = sNodeText.Substring(0, FirstNumberPosition) &
        CInt(Val(sNodeText.Substring(FirstNumberPosition))).ToString("000")
    Else
      NodeTextNormalize = sNodeText
    End If

  End Function

  ''' <summary>
  ''' Keeps the tab control 8 pixels narrower than the control.
  ''' </summary>
  Private Sub WDMVars_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
    Me.tsVars.Width = Me.Width - 8
  End Sub
End Class
End Namespace
