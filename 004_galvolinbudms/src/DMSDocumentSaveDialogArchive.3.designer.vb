Partial Class DMSDocumentSaveDialogArchive
    Inherits galvolin.ui.XPForm

    Friend WithEvents chkSaveRABox As galvolin.bu.dms.ui.GraphicalCheckbox
    Friend WithEvents frameRABox As System.Windows.Forms.Panel
    Friend WithEvents pnlPostAndWebAkte As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents flowpnlRABox As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents tmrTipOfTheDay As System.Windows.Forms.Timer
    Friend WithEvents FlowLayoutPanel1 As System.Windows.Forms.FlowLayoutPanel
    Friend WithEvents cmbScanSaveFormat As galvolin.ui.XPComboSimple
    Friend WithEvents pnlOCR As System.Windows.Forms.Panel
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents pnlNotiz As System.Windows.Forms.Panel
    Friend WithEvents pnlWebAkte As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents CtrlDKSVonAn1 As galvolin.bu.dms.ui.ctrlDKSVonAn
    Friend WithEvents lblDKSVonAn As System.Windows.Forms.Label
    Friend WithEvents lblDKSVersandWeg As System.Windows.Forms.Label
    Friend WithEvents CmbDKSWeg1 As galvolin.bu.dms.ui.cmbDKSWeg
    Friend WithEvents pnlGoMandantApp As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkSendAnGoMandantApp As galvolin.ui.XPCheckButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents lblBetreffEMail As System.Windows.Forms.Label
    Friend WithEvents chkBetreffEmail As galvolin.ui.XPCheckButton
    Friend WithEvents pnlPostkorb As System.Windows.Forms.Panel
    Friend WithEvents pnlEMandantenAkte As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents pnlEMandantenAkteIN As System.Windows.Forms.Panel
    Friend WithEvents chkEMandantenAkte As galvolin.ui.XPCheckButton
    Friend WithEvents lblEMandantenAkte1 As System.Windows.Forms.Label
    Friend WithEvents KurzbriefNotiz1 As galvolin.bu.dms.ui.KurzbriefNotiz
    Friend WithEvents pnlTblVerfNotWV As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblAddVerfuegung As System.Windows.Forms.Label
    Friend WithEvents lblAddNotiz As System.Windows.Forms.Label
    Friend WithEvents lblCallWiedervorlage As System.Windows.Forms.Label
    Friend WithEvents pnlUseMailSubject As System.Windows.Forms.Panel
    Friend WithEvents chkUseEMailSubject As galvolin.ui.XPCheckButton
    Friend WithEvents pnlEingangStempel As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents chkEingangsStempel As galvolin.ui.XPCheckButton
    Friend WithEvents lblEingangsStempel As System.Windows.Forms.Label
    Friend WithEvents clmSelected As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents clmBemerkung As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents clmEingangsstempel As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents lblEingDatum As System.Windows.Forms.Label
    Friend WithEvents xpEingDatum As galvolin.ui.XPDatum
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents chkPrintDocuments As galvolin.ui.XPCheckButton
    Friend WithEvents chkPrintOptions As galvolin.ui.XPCheckButton
    Friend WithEvents lblVorschauBtn As System.Windows.Forms.Label
    Friend WithEvents lblFRWFStempel As System.Windows.Forms.Label
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents m_ColAttachments As System.ComponentModel.BindingList(Of bu.dms.Data.DMSDocument.Attachment)
    Friend WithEvents m_ColAttachments4Grid As System.ComponentModel.BindingList(Of bu.dms.Data.DMSDocument.Attachment)

    Friend Property SavedDocuments() As IEnumerable(Of Data.DMSDocumentFields)
    Friend Property PrintOptions As Boolean
    Friend Property PrintDocument As Boolean
    Friend Property DataSource() As Data.DataSources.DMSDocumentDataSourceBase
    Friend Property ScanSaveFormat() As galvolin.bu.dms.View.DMSDocumentSaveDialog.ScanSaveFormat
    Public Event BeforeAddItem As galvolin.bu.dms.ui.AbsenderEmpfaenger.BeforeAddItemDelegate

End Class
