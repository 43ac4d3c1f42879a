' Sets up and runs a Word options dialog. The constructor records the calling instance, works out
' from the registry whether the VB6 interface is active, loads printer drivers and the global INI
' path, and enlarges the layout on 144-DPI screens. Load hides the tab control before InitForm
' runs. OK saves via SichereEinstellungen and closes with DialogResult.OK, while Abort closes
' without saving. The E-Porto helpers read Base64-encoded credentials and the stored product ID
' from IniFile.
#Region "Imports"
Imports Selvolio.Central.Help
Imports galvolin.common.contracts
Imports galvolin.common.xptrace
Imports galvolin.tvp.MSWord
Imports System.Windows.Forms
Imports galvolin.common.ramain
Imports galvolin.tvp.E_Porto
#End Region

Namespace ui
Partial Friend Class frmWordOptions
    Inherits System.Windows.Forms.Form

#Region "Controls"
#End Region

#Region "Variablen"
    ''' <summary>
    ''' Name of the calling instance; it stays empty when the constructor gets Nothing and is passed
    ''' to the "New" trace entry.
    ''' </summary>
    Private sAufrufer As String = String.Empty
#End Region

#Region "Events"
    Public Event OnLoginTest As LoginTestEventHandler

#End Region
#Region "Public Functions"
    ''' <summary>
    ''' Maps the enum to a tab page and selects it; any unlisted value falls back to TabPage1.
    ''' </summary>
    Public Sub SetActiveTabElement(ByVal TabNr As TABENUM)
        Dim oTabPage As TabPage
        Select Case TabNr
            Case frmWordOptions.TABENUM.TAB_ALLGEMEIN
                oTabPage = Me.TabPage1
            Case frmWordOptions.TABENUM.TAB_DRUCKEN1
                oTabPage = Me.TabPage4
            Case frmWordOptions.TABENUM.TAB_EPORTO
                oTabPage = Me.EPorto
            Case Else ' Fehler!!! Alles-TabPages enthält alles!
                oTabPage = Me.TabPage1
        End Select
        Me.TabControl1.SelectedTab = oTabPage
    End Sub
#End Region
#Region "Properties"

    ''' <summary>
    ''' The constructor fills this from oParams; the setter swaps the whole parameter object.
    ''' </summary>
    Public Property StampITParameter() As clsWordGEs.StampITParams
        Get
            Return oStampITParams
        End Get
        Set(ByVal Value As clsWordGEs.StampITParams)
            oStampITParams = Value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' gbAusVB6pd8 can be replaced in the constructor by the registry result when neither caller
    ''' flag is set.
    ''' </summary>
    Private gbWordDOCX As Boolean = False, gbAusWord As Boolean = False, gbAusVB6pd8 As Boolean = False
    Private mbHideAnschreiben As Boolean = False
    Private miSelIndexBK As Integer = 0
    Private zuletztWahl As Integer = 0

#Region "Form1"
    ''' <summary>
    ''' Reads Initrm8 from the WWSchnittstelle user information, treating an empty result as "0". It
    ''' returns True for any value other than numeric 1, e.g. "" becomes "0" and gives True, while
    ''' "1" gives False.
    ''' </summary>
    Private Function SchnittstelleVB6aktiv() As Boolean
        Dim Rg As New RAclsRegistry()
        Rg.Company = "SELVOLIO"
        Rg.ProductName = "SELVOLIO"
        Dim sResult As String = String.Empty
        Rg.QueryUserInformationString("WWSchnittstelle", "Initrm8", sResult)
        If sResult = String.Empty Then sResult = "0"
        Return (Val(sResult) <> 1)
    End Function

    Public Sub New(ByVal bWordDOCX As Boolean, ByVal bWord2007 As Boolean, ByVal bAusWord As Boolean, ByVal oParams As galvolin.tvp.MSWord.clsWordGEs.StampITParams, ByVal bAusVB6pd8 As Boolean, Optional ByVal sAufrufInstanz As String = Nothing)
        MyBase.New()
        Me.InitializeComponent()
        'call help
        With RaHelpProvider1
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With

        gbWordDOCX = bWordDOCX

        gbAusWord = bAusWord
        gbAusVB6pd8 = bAusVB6pd8
        If sAufrufInstanz IsNot Nothing Then sAufrufer = sAufrufInstanz
        ' The "New" call is logged only when the HapiAufrufe debug flag is on.
        oXPTrace = New XPTrace(Me.Name, XPtraceAssemblyDebug.ImAktuellemInstanzVerzeichnis)
        If oXPTrace IsNot Nothing Then
            If oXPTrace.RADebugFlag(XPtraceSysDebug.HapiAufrufe) = True Then
                oXPTrace.Monitor("New", sAufrufer)
            End If
        End If
        ' The registry is consulted only when the dialog is opened neither from Word nor with the
        ' VB6 flag already true.
        If gbAusWord = False Then
            If gbAusVB6pd8 = False Then
                gbAusVB6pd8 = Me.SchnittstelleVB6aktiv
                If (oXPTrace IsNot Nothing) AndAlso oXPTrace.RADebugFlag() = True Then oXPTrace.Monitor("Aufruf Exe", "Schnittstelle VB6 = " & gbAusVB6pd8.ToString)
            End If
        End If

        oStampITParams = oParams
        LoadPrinterDriver()
        btnEPortTestLogin.Visible = True

        ' The Using block disposes the INI helper once the global INI path has been copied.
        Using oIni As New clsIniPrepare("frmWordOptions.New")
            GlobalIniFile = oIni.GlobalIniPfad
        End Using

        ' 144 DPI is 150% scaling; the same layout is also forced when the helper parameter is
        ' active. Both sides of Or are always evaluated.
        If Me.CreateGraphics.DpiX = 144 Or Helper.AufParameterAktiv(60023, 0) Then
            Helper.SetFormgroßMitProportional(Me, 5 / 4, Me.Controls, 2.5, My.Resources.Word_FensterNeu2)
            ' Shrinks the button bar font by 4 points to offset the proportional enlargement.
            Me.XpsAbschluss1.Font = New Drawing.Font(Me.XpsAbschluss1.Font.Name, Me.XpsAbschluss1.Font.Size - 4,
                                                     Me.XpsAbschluss1.Font.Style)
            With Me.XPcmdAnlage
                .FlatStyle = FlatStyle.Flat
                .Left = .Left - 5
            End With

            Me.btnLegend.FlatStyle = FlatStyle.Flat
            Me.PictureBox2.Width = 1
            Me.PictureBox3.Width = 1
            Me.PictureBox4.Width = 1

            Me.StartPosition = FormStartPosition.CenterScreen

        End If

        Me.Label30.Text = "Druck-Briefkopf"
        Me.chkBKAustausch.Text = "Briefkopf des aktuell geladenen Dokumentes austauschen"

        RaiseEvent OnCenterDialog(Me, New CenterDialogEventArgs(Me))

    End Sub
    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = DialogResult.Abort
        Me.Close()
    End Sub
    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        SichereEinstellungen()
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub frmWordOptions_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Shift+Alt+Enter acts as OK, but only when PruefeAnlagestrichPos(2) passes; every other
        ' key combination goes to RA_Keys.
        If (e.Shift = True And e.Alt = True) AndAlso (e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return) Then
            If PruefeAnlagestrichPos(2) Then
                XpsAbschluss1_ButtonOKClick(sender, New System.EventArgs)
            End If
        Else
            Dim cRaK As New RAclsRAKeys
            cRaK.RA_Keys(True, e, "32WORD")
        End If
    End Sub
    Private Sub frmWordOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Hidden first so that InitForm can build the tabs before they are shown.
        Me.TabControl1.Visible = False ' unfortunately this patch is very ugly due to a bug in framework
        InitForm()
    End Sub

    ''' <summary>
    ''' The password is read only when a user name exists. If no user is stored, EPKennwort keeps
    ''' whatever value the caller passed in. Non-empty values are Base64-decoded.
    ''' </summary>
    Private Sub EPortoLiesBenutzer(ByRef EPBenutzer As String, ByRef EPKennwort As String)
        EPBenutzer = RARuntime.Instance.RAGetProfile("EPorto", "Benutzer", String.Empty, IniFile)
        If EPBenutzer.Length > 0 Then
            EPBenutzer = Helper.Base64DeCoded(EPBenutzer)
            EPKennwort = RARuntime.Instance.RAGetProfile("EPorto", "Kennwort", String.Empty, IniFile)
            If EPKennwort.Length > 0 Then
                EPKennwort = Helper.Base64DeCoded(EPKennwort)
            End If
        End If
    End Sub

    Private Sub EPortoLiesProduktDaten()
        XpCmbEPortoStd.DataSource = moEPorto.Produktliste
        XpCmbEPortoStd.DisplayMember = "Produkt"
        XpCmbEPortoStd.ValueMember = "Produktcode"

        ' An empty or non-numeric ProdID becomes 0 through Val.
        Dim iProdID As Integer = CInt(Val(RARuntime.Instance.RAGetProfile("EPorto", "ProdID", "", IniFile)))
        ' When the stored ID is already selected, assigning it again would raise no change, so the
        ' product details are fetched directly; otherwise the selection is set.
        If CType(XpCmbEPortoStd.SelectedValue, Integer) = iProdID Then
            EPortoHoleProduktInfos(iProdID)
        Else
            XpCmbEPortoStd.SelectedValue = iProdID
        End If

        lblEPorto5.Text = moEPorto.Preisliste.ToString
        ' Formatted with grouping and two decimals, e.g. 1234.5 shows as 1,234.50 under en-US
        ' separators.
        lblEPorto6.Text = moEPorto.Portokassenwert.ToString("#,##0.00")
    End Sub


#End Region

End Class
End Namespace
