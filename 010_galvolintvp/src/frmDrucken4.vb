' Holds the disposal override and the field declarations of the form frmDrucken4. The fields cover
' its WithEvents controls, two tooltips, a help provider and private working state: a printer
' dictionary keyed by string, printer-info and additional-letter objects, file and path strings,
' flags and a pair of start coordinates.
Imports System.Data.OleDb
Imports System.Collections.Generic
Imports System.Drawing.Printing


Imports Microsoft.VisualBasic

Imports galvolin.StammdatenUI
Imports galvolin.Stammdaten
Imports galvolin.ui
Imports galvolin.common.xptrace
Imports galvolin.tvp.printword
Imports galvolin.global.global
Imports SELVOLIO.Office.Druckdateien.Print
Imports SELVOLIO.Office.Druckdateien.Transform
Imports SELVOLIO.Office.Druckdateien.Collate
Imports SELVOLIO.Office.Druckdateien.Feeder
Imports SELVOLIO.Office.Controls
Imports galvolin.common.routines
Imports Selvolio.beA.Export
Imports selvolio.tvp4.definitions
Imports System.Runtime.InteropServices
Imports Selvolio.Central.Help
Imports galvolin.tvp.manage
Imports galvolin.tvp.docman

Imports TXTextControl
Imports galvolin.tvp.tbinterface
Imports galvolin.business.eformular
Imports System.Windows
Imports galvolin.central.global.definitions
Imports Selvolio.Central.Audio

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmDrucken4
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes sure the base form is still disposed even if releasing the component
        ' container throws.
        Try
            ' Components are released only on an explicit Dispose call (disposing True), not
            ' during finalization, and the Nothing check covers a container that was never
            ' assigned.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Base disposal runs last, so the form's own resources are released after its
            ' components.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets methods attach to these controls' events through Handles clauses.
    ''' </summary>
    Friend WithEvents lblPanSave As System.Windows.Forms.Label
    Friend WithEvents panBereich As System.Windows.Forms.Panel
    Friend WithEvents lblPanBereich As System.Windows.Forms.Label
    Friend WithEvents panAnlagen As System.Windows.Forms.Panel
    Friend WithEvents lblPanAnlagen As System.Windows.Forms.Label
    Friend WithEvents panOriginal As System.Windows.Forms.Panel
    Friend WithEvents lblPanOrig As System.Windows.Forms.Label
    Friend WithEvents picAnlage As System.Windows.Forms.PictureBox
    Friend WithEvents panLine As System.Windows.Forms.Panel
    Friend WithEvents panTitle As System.Windows.Forms.Panel
    Friend WithEvents picCancel As System.Windows.Forms.PictureBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents picTitle As System.Windows.Forms.PictureBox
    Friend WithEvents ToolTip1 As System.Windows.Forms.ToolTip
    Friend WithEvents ZeichnungenUndTextfelderBeiAbschriftAusblendenToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolTip2 As System.Windows.Forms.ToolTip
    Friend WithEvents ContextMenuStrip1 As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider


    Private oXPTrace As galvolin.common.xptrace.XPTrace

    ''' <summary>
    ''' Starts as Nothing because no initializer is shown, and being a Dictionary it holds at most
    ''' one PrinterInfo per string key.
    ''' </summary>
    Private PrinterCache As Dictionary(Of String, PrinterInfo)
    Private sAktennummer As String
    Private bNeuesDruckschema As Boolean
    Private sIniFile As String
    Private sAnlagedateien As String
    Private sHelpfile As String
    ''' <summary>
    ''' Two-line tooltip text joined with vbCrLf: a left click adds one copy and a right click
    ''' removes one.
    ''' </summary>
    Private Const stETB As String = "+1 Exemplar = Klick linke Maustaste" & vbCrLf & " -1 Exemplar = Klick rechte Maustaste"
    ''' <summary>
    ''' Being Const, this label string is substituted at compile time wherever it is referenced.
    ''' </summary>
    Private Const mksOhneAufdruck As String = "(ohne)"
    Private bAltGrFkt As Boolean
    Private mbAbschriftPHvorhanden As Boolean

    Private sAdressNummer As String

    Private oDruckerInfo As galvolin.tvp.printword.PrinterInfoCache
    Private oZusatzschreiben As galvolin.tvp.printword.Zusatzschreiben
    Private msSchemaAngewendet As String

    ''' <summary>
    ''' Integer start coordinates that stay 0 until they are assigned, since Integer fields default
    ''' to zero.
    ''' </summary>
    Private iXstart As Integer
    Private iYstart As Integer

End Class
