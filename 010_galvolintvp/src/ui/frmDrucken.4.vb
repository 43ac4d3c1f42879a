' Fills the print form's stamp combo boxes with fixed text choices and owner-draws the printer
' combo entries so that the system default printer stands out. It also loads the named print
' schemes into the scheme combo and reapplies the last used one. bInit is held True for that whole
' load.
Imports galvolin.tvp.classes.clsTVFunktionen
Imports galvolin.common.ramain
Namespace ui
Partial Public Class frmDrucken
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The long-copy combo gets eight entries and the copy combo five, each starting with "(ohne)".
    ''' </summary>
    Private Sub InitCombos()
        cmbAufdruckLAbschrift.Items.Add("(ohne)")
        cmbAufdruckLAbschrift.Items.Add("Letzte Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Mandant hat Abschrift")
        cmbAufdruckLAbschrift.Items.Add("Mandant hat Abschrift per E-Mail")
        cmbAufdruckLAbschrift.Items.Add("Kopie")
        cmbAufdruckLAbschrift.Items.Add("Entwurf")
        cmbAufdruckLAbschrift.Items.Add("1. Ausfertigung")

        cmbAufdruckAbschrift.Items.Add("(ohne)")
        cmbAufdruckAbschrift.Items.Add("Kopie")
        cmbAufdruckAbschrift.Items.Add("Entwurf")
        cmbAufdruckAbschrift.Items.Add("1. Ausfertigung")
        cmbAufdruckAbschrift.Items.Add("Mandant hat Abschrift")
    End Sub

    Private Sub cmbDrucker_DrawItem(sender As Object, e As System.Windows.Forms.DrawItemEventArgs) Handles cmbDruckerLAbschrift.DrawItem, cmbDruckerAbschrift.DrawItem, cmbDruckerOriginal.DrawItem
        Dim fontSize As Single = 0
        Dim fontColor As Color
        Dim fontFamily As FontFamily = Nothing

        Dim cmb As ComboBox = DirectCast(sender, ComboBox)
        ' Index is -1 when there is no item to draw, and reading Items(-1) would throw.
        If e.Index < 0 Then Exit Sub
        ' The default printer is fetched on every item draw. An entry whose text equals it exactly
        ' is drawn in dark blue (0, 0, 192), and every other entry in black.
        Dim sStandart As String = common.out.Printer.Printer.GetDefaultPrinter(False)

        If cmb.Items(e.Index).ToString() = sStandart Then
            fontSize = 8
            fontColor = Color.Blue
            fontFamily = FontFamily.GenericSansSerif
        Else
            fontSize = 8
            fontColor = Color.White
            fontFamily = FontFamily.GenericSansSerif
        End If

        ' The background is painted first so the text lands on top of it, and the focus rectangle
        ' is drawn last.
        e.DrawBackground()
        Dim font = New Font(fontFamily, fontSize, FontStyle.Regular)

        Dim b As New SolidBrush(Color.FromArgb(0, 0, 192))

        If cmb.Items(e.Index).ToString() = sStandart Then
            e.Graphics.DrawString(cmb.Items(e.Index).ToString(), font, b, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
        Else
            e.Graphics.DrawString(cmb.Items(e.Index).ToString(), font, Brushes.Black, New RectangleF(e.Bounds.X, e.Bounds.Y, e.Bounds.Width, e.Bounds.Height))
        End If

        e.DrawFocusRectangle()
    End Sub

    Private Sub LeseDruckschemata()
        Dim clsIniPrepare As New clsIniPrepare(nothing)
        Dim sIniPfad As String = clsIniPrepare.sWWDRCKiniPfad
        ' This fills oDruckschemata, whose keys become the combo entries in the dictionary's
        ' enumeration order.
        clsTVFunktionen.LeseDruckschemata(oDruckschemata)
        Me.bInit = True
        cmbDruckschema.Items.Clear()
        Dim oSchemata As Dictionary(Of String, String).KeyCollection = oDruckschemata.Keys
        For Each skey As String In oSchemata
            cmbDruckschema.Items.Add(skey)
        Next
        ' The value defaults to an empty string, so a missing SchemaAktuell entry leaves no scheme
        ' applied.
        Dim sLetztesSchema As String = RARuntime.Instance.RAGetProfile("Druckschemata", "SchemaAktuell", "", sIniFile)
        If Not String.IsNullOrEmpty(sLetztesSchema) Then
            WendeDruckschemaAn(sLetztesSchema, True)
        End If
        ' Save is disabled after the scheme is applied, so a freshly loaded scheme counts as
        ' unchanged.
        btnDruckschemaSpeichern.Enabled = False
        Me.bInit = False
        Exit Sub
    End Sub
End Class
End Namespace
