' Holds the designer-managed half of a Windows Forms form: the child controls as WithEvents
' fields, the component container released on disposal, a public CenterForm event and private
' state fields. Dispose frees the container before handing over to the base Form. The WithEvents
' declarations let Handles clauses bind event handlers to whichever control instance each field
' currently holds.
Imports System.ComponentModel
Imports talrevik.common
Imports talrevik.stm
Imports talrevik.ui
Imports talrevik.business.stammdaten.interfaces.components
Imports galvolin.stm
Imports talrevik.tvp
Imports talrevik.dll.routines
Imports talrevik.dll.routines.common
Imports talrevik.common.xptrace
Imports galvolin.constants.common
Imports talrevik.win.application
Imports talrevik.config
Imports galvolin.ui
Imports galvolin.tvp.ui
Imports talrevik.business.datenexport.crypt
Imports pdftron.pdf
Imports Selvolio.Central.Help
Imports talrevik.business.documentmanager.interfaces
Imports Selvolio.Central.Documents.Channels
Imports System.Threading

Namespace kurzbrief.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmKurzbriefMandant
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base Form still releases its window handle and controls
        ' even if disposing the container throws.
        Try
            ' Components are released only on explicit disposal. On the finalizer path (disposing
            ' False) they are left alone, and the Nothing check covers a form whose designer
            ' created no container components.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmbAdr As galvolin.ui.XPComfo
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label0 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents optEnde As galvolin.ui.XPCheckButton
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents anz As galvolin.ui.XPTextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents ChkScheckFormular As galvolin.ui.XPCheckButton
    Friend WithEvents Drucker As galvolin.ui.RAPrinter
    Friend WithEvents Akte As System.Windows.Forms.Label
    Friend WithEvents txtRechnung As galvolin.ui.XPTextBox
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DataGridViewTextBoxColumn3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents XpsAbschluss1 As galvolin.ui.XPSAbschluss
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider

#Region "Deklarationen"

    Public Event CenterForm As CenterFormEventHandler
    ''' <summary>
    ''' These Booleans start as False and the String below as Nothing until assigned, so code that
    ''' reads them before assignment sees those defaults.
    ''' </summary>
    Private bAngezeigt As Boolean
    Private cmdLaden, cmdNext As Integer
    ''' <summary>
    ''' Unlike the Integer command ids around it, cmdSave is typed as the btnIds type nested in
    ''' XPSAbschluss, the same control class as XpsAbschluss1.
    ''' </summary>
    Private cmdSave As galvolin.ui.XPSAbschluss.btnIds
    Private cmdWV As Integer
    Private bAbbruch As Boolean
    Private bMeldung As Boolean
    Private msSaveCaption As String
    Private mbELOstattEAkte As Boolean

#End Region

#Region "Eigenschaften"


#End Region 'Eigenschaften

End Class
End Namespace
