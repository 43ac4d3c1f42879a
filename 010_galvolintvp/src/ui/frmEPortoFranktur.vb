' Asks whether a document should be franked electronically and lets the user pick the postage
' product. The Internetmarke object created in the constructor supplies the combo box list, and
' the Load handler preselects the product ID stored in the INI profile. The Load handler also lays
' out the controls in three DPI tiers. OK is enabled only while the terms checkbox is ticked. Both
' buttons set DialogResult and hide the form rather than closing it, so the caller can still read
' Produktcode afterwards.
Imports Selvolio.Central.Help
Imports galvolin.tvp.E_Porto

Namespace ui
Public Class frmEPortoFranktur
    ''' <summary>
    ''' Created once in the constructor and used only as the data source for the product list.
    ''' </summary>
    Private oEPorto As tvp.E_Porto.Internetmarke
    ''' <summary>
    ''' While True, TextChanged skips autocompletion, both during data binding in Load and while the
    ''' autocomplete helper rewrites the text.
    ''' </summary>
    Private bInit As Boolean = False
    ''' <summary>
    ''' Entspricht der Produkt-ID der Front
    ''' </summary>
    ''' <remarks>Dient zum Auswahl des Produktes</remarks>
    Public ReadOnly Property Produktcode() As Integer
        Get
            ' Returns -1 when nothing is selected, for example when the list is empty or the text
            ' matches no entry.
            Dim iRet As Integer = -1
            If Not cboProduktliste.SelectedValue Is Nothing Then _
                iRet = CType(cboProduktliste.SelectedValue, Integer)
            Return iRet
        End Get
    End Property
    Public Sub New(sHelpFile As String)
        InitializeComponent()
        With RaHelpProvider1
            .HelpNamespace = sHelpFile
            .SetHelpKeyword(Me, "4310")
            .SetHelpNavigator(Me, HelpNavigator.TopicId)
            .SetShowHelp(Me, True)
        End With
        oEPorto = New tvp.E_Porto.Internetmarke()
    End Sub

#Region "XPToolBar..."
    Private Sub frmEPortoFranktur_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim sRAWORDini As String
        Using Param As New clsIniPrepare("frmEPortoFranktur.Load")
            With Param
                sRAWORDini = .sRAWORDiniPfad
            End With
        End Using

        ' Must be set before DataSource and SelectedValue are assigned, because both raise
        ' TextChanged on the combo box.
        bInit = True
        Dim Groesse As Integer = 0
        ' Tiers by horizontal DPI: 144 or more gives 2, 120 to 143 gives 1, and anything below
        ' gives 0. At 120 DPI, for example, Groesse becomes 1.
        If Me.CreateGraphics.DpiX >= 144 Then ' Auf Laptops habe ich mit 96 bis 120 viel gearbeitet
            Groesse = 2
        ElseIf Me.CreateGraphics.DpiX >= 120 Then
            Groesse = 1
        End If
        If Groesse = 1 Then
            Helper.SetFormgroßMitProportional(Me, 1.5, Me.Controls, 1, Nothing)
        ElseIf Groesse = 2 Then
            Helper.SetFormgroßMitProportional(Me, 1.5, Me.Controls, 0, Nothing)
        End If
        cboProduktliste.DisplayMember = "Produkt"
        cboProduktliste.ValueMember = "Produktcode"
        cboProduktliste.DataSource = oEPorto.Produktliste
        ' Val takes the leading numeric part of the stored profile string, and CInt turns it into
        ' the value compared against Produktcode.
        cboProduktliste.SelectedValue = CInt(Val(galvolin.common.ramain.RARuntime.Instance.RAGetProfile("EPorto", "ProdID", "", sRAWORDini)))
        bInit = False
        txtHinweis.Text = "Mit dem Erwerb des Frankiervermerks der Deutschen Post AG stimmen Sie" & vbNewLine & "den AGB in der aktuell gültigen Fassung des Dienstes ""Internetmarke"" zu."
        ' In the scaled layouts, the fixed line break is replaced by a space so the notice wraps
        ' by itself inside its resized box.
        If Groesse > 0 Then txtHinweis.Text = txtHinweis.Text.Replace(vbNewLine, " ")
        ' Esc triggers the cancel button and Enter triggers OK.
        CancelButton = XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idAbbruch)
        AcceptButton = XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.OK)
        txtFrageEporto.Visible = False
        Me.Size = New Drawing.Size(650, 320)
        Me.Font = New Font("Verdana", 11)
        Me.BackColor = Color.White
        PictureBox1.Size = New Size(60, 60)
        PictureBox1.Location = New Point(55, 30)
        PictureBox1.Image = My.Resources.lightbulb_on1
        PictureBox1.SizeMode = PictureBoxSizeMode.Zoom
        txtFrageEporto.Visible = True
        If Groesse > 0 Then
            txtFrageEporto.Size = New Size(430, 102)
            If Groesse = 2 Then
                txtFrageEporto.Location = New Point(190, 20)
            Else
                txtFrageEporto.Location = New Point(190, 25)
            End If
        Else
            txtFrageEporto.Location = New Point(190, 32)
            txtFrageEporto.Size = New Size(430, 100)
        End If
        txtFrageEporto.BackColor = Color.White
        txtFrageEporto.Text = "Soll das Original - Dokument elektronisch frankiert" & vbNewLine & "werden?" & vbNewLine &
                     "Bitte beachten: Die Verbuchung der dafür entstehen-" & vbNewLine & "den Kosten erfolgt automatisch vom angegebenen" & vbNewLine & "E-Porto Konto."
        Label1.Visible = False
        Label2.Visible = False
        Label4.Visible = False
        If Groesse > 0 Then
            txtHinweis.Location = New Point(38, 172)
            chkAGB.Location = New Point(14, txtHinweis.Top - 3)
            If Groesse = 2 Then
                txtHinweis.Size = New Size(580, 36)
                ' Only the highest DPI tier enlarges the form by a further 10 pixels in each
                ' direction.
                Me.Height += 10
                Me.Width += 10
            Else
                txtHinweis.Size = New Size(575, 44)
            End If
        Else
            chkAGB.Location = New Point(14, 185)
            txtHinweis.Location = New Point(38, 182)
            txtHinweis.Size = New Size(580, 60)

        End If
        txtHinweis.BackColor = Color.White
        Label3.Location = New Point(38, 138)
        cboProduktliste.Size = New Size(410, 21)
        cboProduktliste.Location = New Point(190, 135)
        XpToolBar1.Visible = False
        Me.Text = "E-Porto Frankierung"
        Me.Icon = My.Resources.SELVOLIO_Hut_transparent_3216
    End Sub

    ''' <summary>
    ''' Hiding instead of closing keeps the instance alive, so the caller still has access to the
    ''' selection.
    ''' </summary>
    Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        Me.DialogResult = DialogResult.Cancel
        Me.Hide()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(sender As Object, e As EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Hide()
    End Sub

    Private Sub XpToolBar1_ButtonInfoClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonInfoClick
        Dim RA7Key As galvolin.common.ramain.RAclsRAKeys
        If Helper.HauptmenueGestartet() Then
            RA7Key = New galvolin.common.ramain.RAclsRAKeys()
            Dim Frmcode As String = "32word"
            ' Sends Ctrl+Alt+F1 with a fixed form code, and only when the main menu is running.
            RA7Key.RA_Keys(False, New KeyEventArgs(Keys.F1 Or Keys.Control Or Keys.Alt), Frmcode)
        End If
    End Sub

    Private Sub XpToolBar1_ButtonHilfeClick(sender As Object, e As EventArgs) Handles XpToolBar1.ButtonHilfeClick
        ' Raises F1, which the help provider answers with the topic configured in the constructor.
        SendKeys.Send("{F1}")
    End Sub
#End Region

#Region "checkNormal"
    Private Sub XpCheckButton1_CheckedChanged(sender As Object, e As EventArgs) Handles chkAGB.CheckedChanged
        ' Keeps OK enabled exactly when the terms are accepted.
        XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.OK).Enabled = chkAGB.Checked
    End Sub
    ''' <summary>
    ''' Lets the caller preset acceptance. If the value equals the current state, CheckedChanged
    ''' does not fire and OK keeps its current enabled state.
    ''' </summary>
    Public Sub AGBOk(OK As Boolean)
        chkAGB.Checked = OK
    End Sub
#End Region

#Region "cboAutoVervollständigen"
    Private Sub cboProduktliste_TextChanged(sender As Object, e As EventArgs) Handles cboProduktliste.TextChanged
        ' Setting the flag first stops the text changes made by the helper from re-entering this
        ' handler.
        If Not bInit Then
            bInit = True
            ' Calls the helper repeatedly until it returns True.
            While Not Helper.CboAutoVervollständigen(cboProduktliste, True)
            End While
            bInit = False
        End If
    End Sub
#End Region

    Private Sub txtHinweis_Click(sender As Object, e As EventArgs) Handles txtHinweis.Click
        ' Clicking the notice text toggles the checkbox, and this runs through CheckedChanged, so
        ' OK follows as well.
        chkAGB.Checked = Not chkAGB.Checked
    End Sub

    Private Sub frmEPortoFranktur_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        ' Focus is given only when the combo box is enabled.
        If cboProduktliste.Enabled Then
            cboProduktliste.Focus()
        End If

    End Sub
End Class
End Namespace
