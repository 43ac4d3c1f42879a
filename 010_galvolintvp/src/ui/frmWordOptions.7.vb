' Backs part of a Word options dialog: an E-Porto tab, a letterhead combo box, owner-drawn tab
' headers and printer list, a help button and a print-dialog checkbox. Ticking the E-Porto
' checkbox creates moEPorto once and fills XpCmbEPortoStd. Choosing an entry there looks up the
' product by ID and fills the info labels. The checkbox can only be enabled when mbGrund is set
' and both the user and password boxes hold non-blank text. Login data is not checked here; the
' test button hands it to whoever handles OnLoginTest.
Option Strict On
Imports galvolin.common
Imports galvolin.common.xptrace
Imports galvolin.common.[out]
Imports galvolin.common.ramain
Namespace ui
Partial Friend Class frmWordOptions
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Members run from 0 to 7 with no gaps, one per named area of the options dialog.
    ''' </summary>
    Public Enum TABENUM
        TAB_ALLGEMEIN = 0
        TAB_BRIEFKOPF = 1
        TAB_SUPPORTINFO = 2
        TAB_DRUCKEN1 = 3
        TAB_DRUCKEN2 = 4
        TAB_CALC = 5
        TAB_EPORTO = 6
        TAB_EINSTELLUNGEN = 7
    End Enum

    ''' <summary>
    ''' Event data that carries only a reference to the dialog form, set once by the constructor and
    ''' exposed read-only.
    ''' </summary>
    Public Class CenterDialogEventArgs
        Inherits EventArgs

        Private oDialog As Form = Nothing

        Public ReadOnly Property Dialog As Form
            Get
                Return oDialog
            End Get
        End Property

        Public Sub New(ByVal oInstanz As Form)
            oDialog = oInstanz
        End Sub
    End Class

    ''' <summary>
    ''' The login test event sends the typed user name and password to its subscriber.
    ''' </summary>
    Public Delegate Sub LoginTestEventHandler(sender As Object, e As tvp.MSWord.LoginTestEventParam)
    Public Delegate Sub On_CenterDialog(sender As Object, e As CenterDialogEventArgs)
    Private Delegate Sub OwnInvoke()


    ''' <summary>
    ''' holt sich alle weiteren Informationen des ProduktID=intProdID 
    ''' und setzt diese in die Objekte
    ''' </summary>
    ''' <param name="ProduktID"></param>
    ''' <remarks>wird in Wordoptionen aufgerufen, wenn gültig angewählt</remarks>
    Private Sub EPortoHoleProduktInfos(ByVal ProduktID As Integer)
        'frmWordOptions -> clsEPorto
        If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
            ' Traced only when the general debug flag is on.
            oXPTrace.Monitor("EPortoHoleProdInfos", "ProduktID:" & ProduktID.ToString)
        End If
        ' Any exception while fetching or displaying the product is swallowed. It is traced only
        ' under the _DEBUGACTIV2 flag, and the labels keep whatever they showed before.
        Try
            If moEPorto IsNot Nothing Then
                Dim Produkt As E_Porto.Internetmarke.Produkt = moEPorto.HoleProdukt(ProduktID)
                If Produkt IsNot Nothing Then
                    ' The price gets two fixed decimals and at least one integer digit, for
                    ' example 0.85 becomes "0.85" and 12.5 becomes "12.50".
                    lblEPorto0.Text = Produkt.Produktpreis.ToString("##0.00")
                    lblEPorto2.Text = Produkt.Produktcode.ToString
                    lblEPorto3.Text = Produkt.hc
                    lblEPorto4.Text = Produkt.Zusatz
                Else
                    'falls kein Produkt vorhanden
                    lblEPorto0.Clear()
                    ' An unknown ID blanks the same four fields that the found branch fills.
                    lblEPorto2.Clear()
                    lblEPorto3.Clear()
                    lblEPorto4.Clear()
                End If
            Else
                ' If the product source was never created (checkbox not ticked yet), nothing
                ' changes on screen.
                If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(contracts.XPtraceSysDebug._DEBUGACTIV2) Then
                    oXPTrace.Monitor("EPortoHoleProdInfos", "clsEPorto Nothing!")
                End If
            End If
        Catch
            If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag(contracts.XPtraceSysDebug._DEBUGACTIV2) Then
                oXPTrace.Monitor("EPortoHoleProdInfos", "Fehler")
            End If
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' es wurde vom User ein E-Porto Tarif ausgewählt, infos eintragen!
    ''' </summary>
    Private Sub XpCmbEPortoStd_SelectedValueChanged(sender As Object, e As EventArgs) Handles XpCmbEPortoStd.SelectedValueChanged
        ' A product object itself, rather than its ID, counts the same as no selection and takes
        ' the clearing branch. Only a plain ID value is converted with CInt and looked up.
        If XpCmbEPortoStd.SelectedValue IsNot Nothing AndAlso XpCmbEPortoStd.SelectedValue.GetType IsNot GetType(E_Porto.Internetmarke.Produkt) Then
            If oXPTrace IsNot Nothing AndAlso oXPTrace.RADebugFlag() Then
                oXPTrace.Monitor("CmbEPorto_SelValChngd")
            End If

            'ProduktID aus CmbEPotoStd.SelectedValue holen!
            'Produkt suchen und alles eintragen
            EPortoHoleProduktInfos(CInt(XpCmbEPortoStd.SelectedValue))
        Else
            ' Clearing the labels and the combo text keeps stale tariff data from showing without
            ' a valid selection.
            lblEPorto0.Text = String.Empty
            lblEPorto2.Text = String.Empty
            lblEPorto3.Text = String.Empty
            lblEPorto4.Text = String.Empty
            XpCmbEPortoStd.Text = String.Empty
        End If
    End Sub

    Private Sub XpTxtEBenutzer_TextChanged(sender As Object, e As EventArgs) Handles XpTxtEBenutzer.TextChanged
        ' Blank input such as "   " trims to length 0 and keeps the checkbox disabled. The
        ' password handler below repeats this test so that editing either field re-evaluates it.
        XpChkEPortoAktiv.Enabled = mbGrund AndAlso XpTxtEBenutzer.Text.Trim.Length > 0 AndAlso XpTxtEKennwort.Text.Trim.Length > 0
    End Sub

    Private Sub XpTxtEKennwort_TextChanged(sender As Object, e As EventArgs) Handles XpTxtEKennwort.TextChanged
        XpChkEPortoAktiv.Enabled = mbGrund AndAlso XpTxtEBenutzer.Text.Trim.Length > 0 AndAlso XpTxtEKennwort.Text.Trim.Length > 0
    End Sub

    ''' <summary>
    ''' The texts are passed untrimmed, unlike the trimmed test that enables the E-Porto checkbox.
    ''' </summary>
    Private Sub btnEPortTestLogin_Click(sender As Object, e As EventArgs) Handles btnEPortTestLogin.Click
        'E-Pay Loginstest
        'diese Loginstestdaten weiterleiten an den Aufrufer, weil:
        'Aufrufer: EPortoLoginDaten in clsEPorto prüfen muss
        RaiseEvent OnLoginTest(sender, New tvp.MSWord.LoginTestEventParam((XpTxtEBenutzer.Text), (XpTxtEKennwort.Text)))
    End Sub

    Private Sub cboEBriefkopf_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cboEBriefkopf.SelectedIndexChanged
        ' An index of -1 (nothing selected) is ignored, so zuletztWahl always keeps the last real
        ' choice for the Validating handler to restore.
        If cboEBriefkopf.SelectedIndex <> -1 Then zuletztWahl = cboEBriefkopf.SelectedIndex
    End Sub

    Private Sub cboEBriefkopf_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles cboEBriefkopf.Validating
        ' FindStringExact returns a negative value when the typed text matches no list entry
        ' exactly.
        If cboEBriefkopf.FindStringExact(cboEBriefkopf.Text) < 0 Then ' Benutzer hat nicht aus der List ausgewählt, sondern von Hand etwas eingetragen
            ' The DataSource must be a List(Of clsBKsWW.ComboFeldEintrag) for this cast to
            ' succeed.
            If (CType(cboEBriefkopf.DataSource, List(Of clsBKsWW.ComboFeldEintrag))).Count > 0 Then ' Liste ist nicht leer
                ' Typed free text is replaced by the last entry picked from the list.
                cboEBriefkopf.SelectedIndex = zuletztWahl
            Else
                ' With an empty list there is nothing to fall back on, so both the selection and
                ' the typed text are cleared.
                cboEBriefkopf.SelectedIndex = -1
                cboEBriefkopf.Text = String.Empty

            End If
        End If
    End Sub

    ''' <summary>
    ''' Zeichnet die Tab-Reiter auf weissem Hintergrund
    ''' </summary>
    Private Sub TabControl1_DrawItem(sender As Object, e As DrawItemEventArgs) Handles TabControl1.DrawItem
        Dim g As Graphics = e.Graphics
        Dim bkgImage As Image = My.Resources.White
        ' The white image is stretched over the whole control before any header is drawn. Every
        ' tab is redrawn on each call, not only the one named in e.Index.
        g.DrawImage(bkgImage, 0, 0, TabControl1.Width, TabControl1.Height)
        For iTab As Integer = 0 To TabControl1.TabPages.Count - 1
            Dim sTabName As String = TabControl1.TabPages(iTab).Text
            TabControl1.TabPages(iTab).BorderStyle = BorderStyle.FixedSingle

            Dim p As New Pen(Color.White)
            Dim br As Brush = New SolidBrush(Color.Black)

            Dim x As Rectangle = TabControl1.GetTabRect(iTab)
            Dim xx As RectangleF = TabControl1.GetTabRect(iTab)

            ' The text box is moved down 2 pixels and widened by 6 so the caption is not clipped.
            ' The outline uses the unmodified rectangle.
            xx.Y += 2
            xx.Width += 6
            g.DrawString(sTabName, TabControl1.Font, br, xx)
            ' The outline is white, so on the white background the tab borders blend in.
            g.DrawRectangle(p, x)
        Next
    End Sub

    Private Sub btnLegend_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnLegend.Click
        With RaHelpProvider1
            ' Keyword 1821 is set only for the duration of the F1 key press that opens that help
            ' topic.
            .SetHelpKeyword(Me, "1821")
            ' UserControl Mheadeinstellungen enthält aktuell die help - continuation korrekt, allerdings nicht durchreichen an den helpprovider, der kennt nur furm der namenskonvention HilfeID = varIndex * 100 + varSubIndex

            SendKeys.Send("{F1}")
            ' SendKeys.Send does not wait for the key to be processed. The pause lets F1 be
            ' handled before the keyword goes back to 1401.
            RARuntime.Instance.RABSleep(1000)
            .SetHelpKeyword(Me, "1401")

        End With
    End Sub

    Private Sub chkDruckdialogEx_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkDruckdialogEx.CheckedChanged
        If chkDruckdialogEx.Checked Then
            ' When ticked, XPchkERV is hidden unless gbAusVB6pd8 is set. When cleared, XPchkERV is
            ' shown and GroupBox12 is hidden. GroupBox12 is not shown again here.
            If Not gbAusVB6pd8 Then XPchkERV.Visible = False
        Else
            GroupBox12.Visible = False
            XPchkERV.Visible = True
        End If
    End Sub

    Private Function GetStandardDrucker() As String
        ' Nothing means the default printer has not been queried yet, so the lookup runs at most
        ' once per form instance.
        If msStandarddrucker Is Nothing Then
            msStandarddrucker = Printer.Printer.GetDefaultPrinter(False)
            If String.IsNullOrEmpty(msStandarddrucker) Then
                ' A non-empty placeholder is stored so that the Nothing test above stops further
                ' lookups when no default printer exists.
                msStandarddrucker = "dagibtesjamaleinfachkeinenstandarddrucker"
            End If
        End If

        Return msStandarddrucker
    End Function

    Private Sub cmbPrinterFaxN1_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cmbPrinterFaxN1.DrawItem

        ' A negative index arrives when there is no item to draw, for example in an empty list.
        If e.Index < 0 Then Exit Sub

        Dim fontSize As Single = 8
        Dim fontFam As FontFamily = FontFamily.GenericSansSerif
        Dim sTextToDraw As String = cmbPrinterFaxN1.Items(e.Index).ToString
        ' Each item's text is compared with the cached default printer name to decide its colour.
        Dim bIsDefaultDrucker As Boolean = (sTextToDraw = GetStandardDrucker())
        Dim clColor As Color
        If bIsDefaultDrucker Then
            clColor = Color.Blue
        Else
            clColor = Color.White
        End If

        e.DrawBackground()

        Dim myFont As Font = New Font(fontFam, fontSize, FontStyle.Regular)
        Dim myBrush = New SolidBrush(Color.FromArgb(0, 0, 192))
        Dim Dest As New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height)
        If bIsDefaultDrucker Then
            ' The default printer is drawn in dark blue (0, 0, 192), all others in black, in
            ' 8-point generic sans-serif.
            e.Graphics.DrawString(sTextToDraw, myFont, myBrush, Dest)
        Else
            e.Graphics.DrawString(sTextToDraw, myFont, Brushes.Black, Dest)
        End If
        e.DrawFocusRectangle()

    End Sub

    Private Sub cmbPrinterFaxN1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbPrinterFaxN1.SelectedIndexChanged
        Dim oPD = New System.Drawing.Printing.PrintDocument
        ' A new PrintDocument starts on the system default printer. The edit field turns the same
        ' dark blue as the list entry when that printer is chosen.
        If oPD.PrinterSettings.PrinterName = cmbPrinterFaxN1.Text Then
            cmbPrinterFaxN1.ForeColor = Color.FromArgb(0, 0, 192)
        Else
            cmbPrinterFaxN1.ForeColor = Color.Black
        End If

    End Sub

    ''' <summary>
    ''' E-Porto
    ''' </summary>
    ''' <remarks>
    ''' clsEPorto als Objekt instanzieren
    ''' wenn es klappt
    ''' EPortoLiesProduktDaten() 'Produktdatein in CmbEPorto eintragen für Ausswahl
    ''' CmbEPorto aktivieren
    ''' </remarks>
    Private Sub XpChkEPortoAktiv_CheckedChanged(sender As Object, e As EventArgs) Handles XpChkEPortoAktiv.CheckedChanged
        'Portoberechnungsbereich aktivieren (Objekt instanzieren und Daten aufbereiten)
        'E-Porto Aenderungen erst übernehmen, wenn im aufrufende Fenster F5 gedrückt wird.
        'E-Porto Berechnung
        'erst wenn Checkboxchecked=true ist Objekt instanzieren
        'wenn Objekt gesetzt, dann nicht nochmal, weil Instanz schon vorhanden.
        If XpChkEPortoAktiv.Checked AndAlso moEPorto Is Nothing Then
            ' The product source is created only on the first tick. Unticking leaves moEPorto in
            ' place, so ticking again does not reload.
            Try
                ' If the constructor throws, moEPorto stays Nothing and a later tick tries again.
                moEPorto = New E_Porto.Internetmarke()
                EPortoLiesProduktDaten() 'Produktdatein in CmbEPorto eintragen für Ausswahl
                ' The tariff combo is enabled only after the product data has loaded without an
                ' exception.
                XpCmbEPortoStd.Enabled = True
            Catch ex As Exception
                If oXPTrace.RADebugFlag(contracts.XPtraceSysDebug._DEBUGACTIV2) Then
                    oXPTrace.Monitor("XpChkEPortoAktiv", "Checked", ex.Message)
                End If
                MsgBox("Fehler beim Laden der E-Porto Einstellungen." & vbCr &
                       ex.Message,
                       MsgBoxStyle.Exclamation, mksUeberschrift)
            End Try
        End If
    End Sub

End Class
End Namespace
