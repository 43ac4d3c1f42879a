' Declares the controls, an event and the properties of the frmDrucken4 print dialog. Callers pass
' in address number, file number, page count and flags through properties that only store values,
' and read back the fax printer and the Zusatzschreiben. The four attachment option properties
' keep no state of their own: each reads and writes straight through to oDruckschemen, so the
' dialog and that object always hold one shared value.
Imports TXTextControl
Imports TXTextControl.Web
Imports Selvolio.Legacy.Interface

Imports galvolin.word.printword.Reporting

Imports System.Drawing.Printing

Imports galvolin.tvp.printword

Imports Selvolio.Office.Druckdateien
Imports galvolin.tvp.printword.tvpImages
Imports galvolin.tvp.printword.Detailinfo
Imports Selvolio.Central.Help
Imports Selvolio.Office.Controls
Imports galvolin.tvp.emailaktenversand


Imports galvolin.business.starttextverarbeitung

Partial Public Class frmDrucken4
    Inherits System.Windows.Forms.Form

#Region "Controls"
    ''' <summary>
    ''' These check buttons pick where the printed document is saved; WithEvents lets Handles
    ''' clauses in the class bind to their events.
    ''' </summary>
    Public WithEvents chkSaveOrdner As galvolin.ui.XPCheckButton
    Public WithEvents chkSaveDruckdatei As galvolin.ui.XPCheckButton
    Public WithEvents chkSaveEAkte As galvolin.ui.XPCheckButton
    Public WithEvents chkDokumentSpeichern As galvolin.ui.XPCheckButton
    Public WithEvents lblBis As System.Windows.Forms.Label
    ''' <summary>
    ''' The print range is kept as raw text in the two boxes; nothing here parses or checks it.
    ''' </summary>
    Public WithEvents txtDruckbereichBis As System.Windows.Forms.TextBox
    Public WithEvents txtDruckbereichVon As System.Windows.Forms.TextBox
    Public WithEvents lblVon As System.Windows.Forms.Label
    Public WithEvents chkAnlagestempelBemerkung As galvolin.ui.XPCheckButton
    Public WithEvents chkAnlageGesammelt As galvolin.ui.XPCheckButton
    ''' <summary>
    ''' Original and Abschrift are radio buttons, so only one attachment form can be chosen at a
    ''' time.
    ''' </summary>
    Public WithEvents radAnlageAbschrift As galvolin.ui.XPRadioButton
    Public WithEvents radAnlageOriginal As galvolin.ui.XPRadioButton
    ''' <summary>
    ''' Each send channel has its own check button, so several channels can be ticked together.
    ''' </summary>
    Public WithEvents chkBeA As galvolin.ui.XPCheckButton
    Public WithEvents chkEBrief As galvolin.ui.XPCheckButton
    Public WithEvents chkSignaturmappe As galvolin.ui.XPCheckButton
    Public WithEvents chkOperFax As galvolin.ui.XPCheckButton
    Public WithEvents chkFaxZusaetzlich As galvolin.ui.XPCheckButton
    Public WithEvents chkEMailKB As galvolin.ui.XPCheckButton
    Public WithEvents chkEMailPDF As galvolin.ui.XPCheckButton
    Public WithEvents chkEMailText As galvolin.ui.XPCheckButton
    Public WithEvents chkKBdruck As galvolin.ui.XPCheckButton
#End Region

#Region "Public Events"
    ''' <summary>
    ''' Shadows hides any member of the same name inherited from Form, so handlers attach to this
    ''' event rather than a base member.
    ''' </summary>
    Public Shadows Event OnCenterDialog As OnCenterDialogEventHandler
#End Region

#Region "Private Members"
    '-----------------Druck -----------------------
    Private WithEvents oDruckschemen As printword.DruckschemenVerwaltung
#End Region

#Region "Public Properties"
    Public ReadOnly Property Faxdrucker() As String
        Get
            ' Faxdrucker is the only property here that checks oDruckschemen first; if no scheme
            ' object is assigned it returns Nothing instead of reading through.
            If oDruckschemen IsNot Nothing Then
                Return oDruckschemen.Faxdrucker
            Else
                Return Nothing
            End If

        End Get
    End Property

    ''' <summary>
    ''' Set_AdressNummer
    ''' </summary>
    Public WriteOnly Property AdressNummer() As String
        Set(ByVal value As String)
            ' The value is stored as given, with no validation, including Nothing or an empty
            ' string.
            sAdressNummer = value
        End Set
    End Property

    ''' <summary>
    ''' Set_AktenNummer
    ''' </summary>
    Public WriteOnly Property AktenNummer() As String
        Set(ByVal value As String)
            sAktennummer = value
        End Set
    End Property

    ''' <summary>
    ''' The page count has no range check, so zero or negative values are stored unchanged.
    ''' </summary>
    Public Property AnzahlSeiten() As Integer
        Get
            Return miAnzahlSeiten
        End Get
        Set(ByVal value As Integer)
            miAnzahlSeiten = value
        End Set
    End Property

    ''' <summary>
    ''' AltGrFunktions
    ''' </summary>
    Public WriteOnly Property AltGrFunktions() As Boolean
        Set(ByVal value As Boolean)
            bAltGrFkt = value
        End Set
    End Property


    ''' <summary>
    ''' set_AbschriftPHvorhanden
    ''' </summary>
    Public WriteOnly Property AbschriftPHvorhanden() As Boolean
        Set(ByVal value As Boolean)
            mbAbschriftPHvorhanden = value
        End Set
    End Property

    ''' <summary>
    '''  readonly Property für Gruppenbrief (Zusatzschreiben) (Absender kann sich geändert haben)
    ''' </summary>
    Public ReadOnly Property Zusatzschreiben() As printword.Zusatzschreiben
        Get
            ' Read-only, so callers can read the Zusatzschreiben but cannot swap in another one
            ' through this property.
            Return oZusatzschreiben
        End Get
    End Property

    ''' <summary>
    ''' Auto-properties with no logic; they hold whatever the caller last assigned, Nothing by
    ''' default.
    ''' </summary>
    Public Property Anlagedateien As List(Of EGVPDocumentsItem)
    Public Property AnlagedateienString As String

    ''' <summary>
    ''' The value lives in oDruckschemen, so setting it here is the same as setting
    ''' AnlageBemerkungAlsStempel there.
    ''' </summary>
    Public Property AnlageBemerkung() As Boolean
        Get
            Return oDruckschemen.AnlageBemerkungAlsStempel
        End Get
        Set(ByVal value As Boolean)
            oDruckschemen.AnlageBemerkungAlsStempel = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to AnlageGesammeltEinePDF on oDruckschemen.
    ''' </summary>
    Public Property AnlageEinPDF() As Boolean
        Get
            Return oDruckschemen.AnlageGesammeltEinePDF
        End Get
        Set(ByVal value As Boolean)
            oDruckschemen.AnlageGesammeltEinePDF = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to AnlagenImmerPDF on oDruckschemen.
    ''' </summary>
    Public Property AnlageImmerPDF() As Boolean
        Get
            Return oDruckschemen.AnlagenImmerPDF
        End Get
        Set(ByVal value As Boolean)
            oDruckschemen.AnlagenImmerPDF = value
        End Set
    End Property

    ''' <summary>
    ''' Forwards to AnlageWieOriginal on oDruckschemen.
    ''' </summary>
    Public Property AnlageWieOriginal() As Boolean
        Get
            Return oDruckschemen.AnlageWieOriginal
        End Get
        Set(ByVal value As Boolean)
            oDruckschemen.AnlageWieOriginal = value
        End Set
    End Property

#End Region

End Class
