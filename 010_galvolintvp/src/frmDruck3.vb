' Designer-generated part of a Windows Forms dialog: it declares the child labels and panels, a
' help provider, a private centering event and private working-state fields, and releases the
' component container on disposal. Nothing here assigns the fields.
#Region "Imports"

Imports System.ComponentModel
Imports System.Drawing.Printing
Imports Ra.Fileaccess.Classes
Imports Ra.Fileaccess.Dir
Imports Selvolio.Central.Help
Imports Selvolio.Central.ui
Imports Selvolio.Central.ui.vbe
Imports Selvolio.Central.UI.Dialogs
Imports galvolin.business.documentmanager
Imports galvolin.business.documentmanager.interfaces
Imports galvolin.business.objekte.Aktenverwaltung
Imports galvolin.business.objekte.Dokumenteingangsbuch
Imports galvolin.central.dataaccess.Aktenverwaltung
Imports galvolin.central.dataaccess.SchriftUndWordverwaltung
Imports galvolin.central.dataaccess.Stammdaten
Imports galvolin.central.routines
Imports galvolin.central.ui
Imports galvolin.central.ui.vbe
Imports galvolin.common
Imports galvolin.common.xpinternalstrings

#End Region

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmDruck3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Container for the form's non-control components; Dispose releases it only when it is not
    ''' Nothing.
    ''' </summary>
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' WithEvents lets Handles clauses bind event handlers to these controls.
    ''' </summary>
    Friend WithEvents lblPanBereich As Label
    Friend WithEvents panDrucker As Panel
    Friend WithEvents lblPanDrucker As Label
    Friend WithEvents panZoom As Panel
    Friend WithEvents lblPanZoom As Label
    Friend WithEvents Label9 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents panSave As Panel
    Friend WithEvents lblPanSave As Label
    Friend WithEvents panSchema As Panel
    Friend WithEvents lblPanSchema As Label
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider

#Region "Private Event"
    ''' <summary>
    ''' A Private event can only be raised and handled from inside this class.
    ''' </summary>
    Private Event OnCenterDialog As OnCenterDialogEventHandler

#End Region


    Private oXPTrace As galvolin.common.xptrace.XPTrace
    ''' <summary>
    ''' Printer entries are keyed by a String.
    ''' </summary>
    Private PrinterCache As Dictionary(Of String, PrinterInfo)
    Private sAktennummer As String
    Private bNeuesDruckschema As Boolean
    Private sIniFile As String
    Private sAnlagedateien As String
    Private sHelpfile As String

    ''' <summary>
    ''' A two-line text joined with vbNewLine and fixed at compile time.
    ''' </summary>
    Private Const stETB As String = "+1 Exemplar = Klick linke Maustaste" & vbNewLine & " -1 Exemplar = Klick rechte Maustaste"
    ''' <summary>
    ''' The literal "(ohne)", kept as a named constant.
    ''' </summary>
    Private Const mksOhneAufdruck As String = "(ohne)"

    Private bAltGrFkt As Boolean

    Private mbAbschriftPHvorhanden As Boolean
    Private sAdressNummer As String

    Private oDruckerInfo As galvolin.tvp.printword.PrinterInfoCache
    Private oZusatzschreiben As galvolin.tvp.printword.Zusatzschreiben
    Private miAnzahlSeiten As Integer

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally guarantees MyBase.Dispose runs even if releasing the components throws.
        Try
            ' When disposing is False, managed objects are left alone. AndAlso also skips the call
            ' when components is Nothing.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
