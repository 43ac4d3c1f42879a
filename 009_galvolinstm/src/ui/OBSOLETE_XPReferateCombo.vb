' Defines a combo box that is marked obsolete. Before the designer-generated InitializeComponent
' runs, its constructor sets a single border and a first-entry text made of two words joined by a
' tab.
Namespace ui
    <System.ComponentModel.Description("SELVOLIO NET ReferateComboBox")>
    <System.Drawing.ToolboxBitmap(GetType(ResUIAkten), "galvolin.stm.ui.XPReferateCombo.bmp")>
    <Obsolete("Bitte benutzen Sie die XPReferateCombo aus der talrevik.business.stammdaten.ui.dll (namespace: galvolin.stm.ui) - Hintergrund: dieses Control ist stark fehlerhaft und wird darum komplett ersetzt.")>
    Public Class OBSOLETE_XPReferateCombo
        Public Sub New()
            MyBase.New()

            MyBase.ErsterEintragAlleText = "Alle" & vbTab & "Referate"
            MyBase.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle

            ' This call is required by the Windows Form Designer.
            InitializeComponent()
        End Sub
    End Class
End Namespace
