' A user control that shows document processing statuses in a combo box and exposes the chosen
' status as an integer ID. When the user picks an entry, its text is turned into a DokumentStatus,
' and that status's ID is written through the DokumentBearbeitungStatus property. The setter
' selects the matching row and raises DokumentBearbeitungStatusChanged. When the mask file changes
' or the combo reports Loaded, the current value is saved and the backing field is cleared to 0
' before the value is reassigned. Without that reset, the setter's equality check would skip the
' reselection. _iVorschlagWert takes precedence in the getter until a set or a selection change
' resets it to -1.
Option Explicit On
Namespace ui
Public Class DMSDocumentBearbeitungsstatus2

    Private Const _ITEMHEIGHT_ As Integer = 16
    Private Const _IMAGEHEIGHT_ As Integer = 16
    ''' <summary>
    ''' Dieser Wert wird benötigt, wenn von außen eine Würteinstellung
    ''' erfolgt und der Combo bereits gefüllt ist.
    ''' </summary>
    ''' <remarks></remarks>
    Private _iVorschlagWert As Integer = -1
    Private _DokumentBearbeitungStatus As Integer

    Public Event DokumentBearbeitungStatusChanged As EventHandler
    Public Event DokStatusMaskeChanged As EventHandler

    Private WithEvents _FileChangeWatcher As FileChangeWatcher

    Protected Overrides Sub OnResize(e As EventArgs)
        MyBase.OnResize(e)
        ' The extra pixel keeps the control just taller than the combo whenever it is resized or
        ' its padding changes.
        Me.Height = Me.cmbDokStatus.Height + 1
    End Sub

    Public Sub New()
        InitializeComponent()
        InitControl()
        DokumentBearbeitungStatus = 0
        ' The watcher's FileChanged handler rebuilds the combo from the mask file and restores the
        ' status that was selected.
        _FileChangeWatcher = New FileChangeWatcher(bu.dms.Data.DokumentStatusCollection.MaskFilename)
    End Sub

    ''' <summary>
    ''' Belegung des Combos.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitControl()
        'Status-Kombo füllen.
        With cmbDokStatus
            .Maske = galvolin.common.contracts.XPMasken.DOKUMENT_STATUS
            .ErsterEintragLeer = True
            .DropDownStyle = ComboBoxStyle.DropDownList
            Me.Height = Me.cmbDokStatus.Size.Height
            .ColorShape = galvolin.ui.ComfoBoxColorShape.Hinterlegt
            ' If the filled combo already has a selection, its status ID becomes the pending
            ' value; a failure is only reported.
            If Not .SelectedItem Is Nothing Then
                Try
                    Dim oDokSt As New bu.dms.Data.DokumentStatus(CType(cmbDokStatus.SelectedItem, galvolin.ui.XPComfoItem).Text)
                    _iVorschlagWert = oDokSt.ID
                Catch oEx As Exception
                    galvolin.bu.Tools.ErrorMessage(oEx, True)
                End Try
            End If
        End With
    End Sub

    ''' <summary>
    ''' Liefert oder setzt den Status des Dokumentes.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' ab 23-02-2011 mit String austauschen.
    ''' </remarks>
    Public Property DokumentBearbeitungStatus() As Integer
        Get
            If _iVorschlagWert > -1 Then
                Return _iVorschlagWert
            End If
            Return _DokumentBearbeitungStatus
        End Get
        Set(ByVal value As Integer)
            ' Assigning the current value again does nothing, so callers that need a forced
            ' reselection first set the field to 0.
            If Not Me._DokumentBearbeitungStatus.Equals(value) Then
                Dim nOldindex As Integer = cmbDokStatus.SelectedIndex
                Try
                    ' Column 0 is searched for the ID's text; if the search or the selection
                    ' throws, the catch puts back the previous index and leaves the field and
                    ' events untouched.
                    Me.cmbDokStatus.SelectedIndex = cmbDokStatus.FindStringCol(0, value.ToString, 0)

                    Me._DokumentBearbeitungStatus = value

                    RaiseEvent DokumentBearbeitungStatusChanged(Me, EventArgs.Empty)
                    ' An explicit set overrides any pending value, so the getter now returns the
                    ' backing field.
                    _iVorschlagWert = -1
                Catch oEx As Exception
                    cmbDokStatus.SelectedIndex = nOldindex
                End Try
            End If
        End Set
    End Property

    <System.ComponentModel.DefaultValue(15)> _
    Public Property ItemHeight() As Integer
        Get
            Return cmbDokStatus.ItemHeight
        End Get
        Set(ByVal value As Integer)
            ' Values assigned from within InitializeComponent are ignored, so the combo's own item
            ' height stays in effect during designer setup.
            If value <> Me.ItemHeight AndAlso Not galvolin.bu.Tools.shortCallerName() = "InitializeComponent" Then
                cmbDokStatus.ItemHeight = value
                Me.Height = Me.cmbDokStatus.Size.Height
            End If
        End Set
    End Property

    ''' <summary>
    '''Tritt ein, wenn die Maske neu eingelesen wurde. Der aktuelle Wert 
    '''wird anschließend erneut gesetzt.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub cmbDokStatus_Loaded(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDokStatus.Loaded
        ' The field is zeroed so the following assignment of iWert passes the equality check and
        ' reselects the row in the reloaded list.
        Dim iWert As Integer = _DokumentBearbeitungStatus
        _DokumentBearbeitungStatus = 0
        cmbDokStatus.SelectedIndex = -1
        DokumentBearbeitungStatus = iWert
        RaiseEvent DokStatusMaskeChanged(Me, EventArgs.Empty)
    End Sub

    Private Sub cmbDokStatus_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbDokStatus.KeyDown
        ' Backspace or Delete clears the status to 0.
        If e.KeyCode = Keys.Back Or e.KeyCode = Keys.Delete Then
            DokumentBearbeitungStatus = 0
        End If
    End Sub

    ''' <summary>
    ''' Anzeigefehler werden nur abgefangen, native Achtungsmeldungen kommen
    '''aus der Entity.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub cmbDokStatus_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbDokStatus.SelectedIndexChanged
        _iVorschlagWert = -1
        ' An empty selection falls back to the first item, and the method returns; the follow-up
        ' SelectedIndexChanged then handles that item.
        If cmbDokStatus.SelectedItem Is Nothing Then
            cmbDokStatus.SelectedItem = cmbDokStatus.Items(0)
            Return
        End If
        Try
            Dim oDokSt As New bu.dms.Data.DokumentStatus(CType(cmbDokStatus.SelectedItem, galvolin.ui.XPComfoItem).Text)
            Me.DokumentBearbeitungStatus = oDokSt.ID
            RaiseEvent DokumentBearbeitungStatusChanged(Me, EventArgs.Empty)
        Catch oEx As Exception
            galvolin.bu.Tools.ErrorMessage(oEx, True)
        End Try
    End Sub

    Protected Overrides Sub OnEnabledChanged(ByVal e As System.EventArgs)
        MyBase.OnEnabledChanged(e)
        cmbDokStatus.Enabled = Me.Enabled
    End Sub

    Protected Overrides Sub OnBackColorChanged(ByVal e As System.EventArgs)
        MyBase.OnBackColorChanged(e)
        cmbDokStatus.BackColor = Me.BackColor
    End Sub

    Protected Overrides Sub OnForeColorChanged(ByVal e As System.EventArgs)
        MyBase.OnForeColorChanged(e)
        cmbDokStatus.ForeColor = Me.ForeColor
    End Sub

    Private Sub _FileChangeWatcher_FileChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _FileChangeWatcher.FileChanged

        Dim nBak As Integer = _DokumentBearbeitungStatus
        _DokumentBearbeitungStatus = 0

        cmbDokStatus.SelectedIndex = -1
        ' Setting Maske to 0 before InitControl assigns the status mask again, which makes the
        ' combo reload its entries; the saved value is then reapplied in the same way as in
        ' cmbDokStatus_Loaded.
        cmbDokStatus.Maske = 0
        InitControl()

        DokumentBearbeitungStatus = nBak

    End Sub

    Private Sub DMSDocumentBearbeitungsstatus2_PaddingChanged(sender As Object, e As EventArgs) Handles Me.PaddingChanged
        ' Reuses the resize logic so the control's height is recalculated after padding changes.
        OnResize(e)
    End Sub
End Class
End Namespace
