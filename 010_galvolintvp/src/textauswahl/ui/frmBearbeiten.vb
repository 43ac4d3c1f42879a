' Declares part of a Windows Forms dialog: menu items and a help provider bound with WithEvents, a
' trace object and a selection position, plus a title constant and a CenterForm event that
' subscribers can handle.
Namespace textauswahl.ui
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class frmBearbeiten
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets handler methods attach through a Handles clause, and assigning a new item to
    ''' the field moves those handlers to it.
    ''' </summary>
    Friend WithEvents ABankNurNameOrtBLZToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BBankNurKontonummerToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents CBankNurBICToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DBankNurIBANToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeburtsdatumOderHandelsregisternummerToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BGeburtsortOderRegistergerichtToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents NStaatsangehörigkeitToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents GeburtsnameUndVertretungsverhältnisToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ANurVertretungsverhältnisToolStripMenuItem3 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BNurGeburtsnameToolStripMenuItem2 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents WDMToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Also declared WithEvents, so its events can be handled the same way as the menu items.
    ''' </summary>
    Friend WithEvents RaHelpProvider1 As Selvolio.Central.Help.RAHelpProvider


    ''' <summary>
    ''' No initializer, so it holds Nothing until code assigns it.
    ''' </summary>
    Private oXPTrace As galvolin.common.xptrace.XPTrace

    ''' <summary>
    ''' Starts at 0 until some code assigns it.
    ''' </summary>
    Private miSelStartStoppStelle As Integer


    '+++ Zum Ausdrucken +++
    Protected Const mksTitel As String = "Textbausteinverwaltung: Text bearbeiten"


#Region "Eventteil"


    '+++ ID: 42238 +++
    Public Event CenterForm As CenterFormEventArgs

#End Region


End Class

End Namespace
