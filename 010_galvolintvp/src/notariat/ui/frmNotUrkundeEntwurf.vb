' A dialog that shows a file number and a deed number and lets the user pick one draft from a
' combo box. The constructor fills the combo from a value list, keeps each entry's assigned value
' as item data and preselects the last entry. OK resolves a file name from the selected item or,
' failing that, from the displayed text, and exposes it through Dateiname. Both buttons set
' DialogResult and hide the form instead of closing it.
Imports galvolin.common.xptrace
Imports galvolin.common.contracts

Namespace notariat.ui
Partial Public Class frmNotUrkundeEntwurf
    Private sAufrufer As String = String.Empty
    Private oXPTrace As XPTrace
    ''' <summary>
    ''' Stays Nothing until OK is pressed, and OK first resets it to empty, so an empty value after
    ''' OK means no file name could be resolved.
    ''' </summary>
    Private sDateiname As String = Nothing

    ''' <summary>
    ''' When called through this type, both Show overloads do nothing, but ShowDialog is not
    ''' shadowed.
    ''' </summary>
    Protected Overridable Shadows Sub Show(ByVal owner As System.Windows.Forms.IWin32Window)
    End Sub

    Protected Overridable Shadows Sub Show()
    End Sub

#Region "Getter/Setter"
    Public ReadOnly Property Dateiname() As String
        Get
            Dateiname = sDateiname
        End Get
    End Property

#End Region

#Region "Konstruktor"

    Public Sub New(ByVal sAktenNr As String, ByVal sUrkundeNr As String, ByVal oEnwürfe As List(Of Helper.WerteListe), Optional ByVal sAufrufinstanz As String = Nothing)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        If sAufrufinstanz IsNot Nothing Then
            sAufrufer = sAufrufinstanz
        End If

        oXPTrace = New XPTrace(Name, XPtraceAssemblyDebug.RA_TEXTVERARBEITUNG)
        If oXPTrace.RADebugFlag(XPtraceSysDebug.RA_TVP_NOTARIAT) Then
            oXPTrace.Monitor("New", sAufrufer)
        End If

        If sAktenNr IsNot Nothing Then
            lblAktenNummer.Text = sAktenNr
        End If
        If sUrkundeNr IsNot Nothing Then
            lblUrkundenNummer.Text = sUrkundeNr
        End If

        Dim iItem As Integer
        ' Each entry's sWert is the visible text, and sWertZugeordnet becomes the item data that
        ' OK later returns; a Nothing list throws here.
        For Each oEn As Helper.WerteListe In oEnwürfe
            iItem = cboEntwürfe.Items.Add(oEn.sWert)
            cboEntwürfe.CboItem(iItem).ItemData = oEn.sWertZugeordnet
        Next

        If cboEntwürfe.ListCount > 0 Then
            ' Preselects the last added entry, so with three drafts the third is shown.
            cboEntwürfe.Text = cboEntwürfe.Items(cboEntwürfe.ListCount() - 1).ToString
        End If

    End Sub
#End Region

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        sDateiname = String.Empty

        Try
            Dim citems As List(Of galvolin.ui.CboItem) = cboEntwürfe.SelectedItems

            If citems.Count > 0 Then
                Dim oDateiname As Object = citems(0).ItemData
                If oDateiname IsNot Nothing Then
                    sDateiname = oDateiname.ToString
                End If
            End If
            ' Fallback for when nothing is selected or the selected item has no data: the
            ' displayed text is searched from index 0.
            If sDateiname = String.Empty Then
                Dim iItem As Integer = cboEntwürfe.FindString(0, cboEntwürfe.Text)
                If iItem >= 0 Then
                    sDateiname = cboEntwürfe.ItemData(iItem).ToString
                End If
            End If
        Catch ex As Exception
            ' Errors are only traced, so OK is still returned, possibly with an empty file name.
            If oXPTrace.RADebugFlag(XPtraceSysDebug.RA_DEBUG_SOFTERROR) Then
                oXPTrace.Monitor("ButtonOKClick", "Fehler", ex.Message)
            End If
        End Try

        DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub frmNotUrkundeEntwurf_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Icon = Helper.GetActualIconWord(True)
        ' OK is enabled only when at least one draft was added.
        XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK).Enabled = cboEntwürfe.Items.Count > 0
    End Sub
End Class
End Namespace
