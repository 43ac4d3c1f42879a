' Handles two form controls that drive copy counts for printing. Checking chkKBdruck raises
' txtAnzahlAbschrift to at least oZusatzschreiben.MandantenAnzahl and keeps the earlier count in
' miAnzahlAbschriftOld. Unchecking restores that count, and the checkbox state is then written to
' the active print schema. XPComboAZ keeps at least one item selected and shows the selection
' count.
Option Explicit On
Option Strict On
Imports galvolin.common.help
Imports galvolin.common
Imports galvolin.common.defaults
Imports galvolin.common.eakte
Imports galvolin.common.config
Imports galvolin.common.xptrace
Imports galvolin.common.security
Imports galvolin.common.audiocd
Imports galvolin.common.printing
Imports galvolin.common.datapool
Imports galvolin.common.events
Imports galvolin.ramdm
Imports galvolin.ui
Imports System.Windows.Forms
Imports TXTextControl
Imports System.Drawing
Imports galvolin.x2004
Imports galvolin.kp.cloudbox
Imports galvolin.kp.cloudbox.models
Imports logging = galvolin.common.logging
Imports Selvolio.Office.Base.Events
Imports galvolin.tvp.printword

Partial Public Class frmDrucken4
    Inherits System.Windows.Forms.Form

#Region "Declarations"

    Delegate Sub OnCenterDialogEventHandler(sender As Object, e As CenterFormEventArgs)

    Enum TV_PrintMode As Short
        TV_PrintMode_Standard = 0
        TV_PrintMode_SelvoLio = 1
    End Enum

    ''' <summary>
    ''' Values are distinct bits, so combined options stay separable, e.g. EAkte Or Text = 5.
    ''' </summary>
    Friend Enum SaveOptions
        none = 0
        EAkte = 1
        Druckdatei = 2
        Text = 4
    End Enum

#End Region

#Region "Ereignisfunktionen"

    Private Sub chkKBdruck_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkKBdruck.CheckedChanged

        If chkKBdruck.Checked Then
            ' Val yields 0 for empty or non-numeric text, so with 3 entered and MandantenAnzahl 5
            ' the box shows 5 and 3 is remembered.
            Dim iAnzahl As Integer = CInt(Val(Me.txtAnzahlAbschrift.Text))
            If iAnzahl < oZusatzschreiben.MandantenAnzahl Then
                Me.txtAnzahlAbschrift.Text = oZusatzschreiben.MandantenAnzahl.ToString
            End If
            miAnzahlAbschriftOld = iAnzahl
        Else
            ' A remembered count of 0, as from empty text, clears the box instead of showing 0.
            ' Afterwards -1 marks that no count is held.
            If miAnzahlAbschriftOld > 0 Then
                Me.txtAnzahlAbschrift.Text = miAnzahlAbschriftOld.ToString
            Else
                Me.txtAnzahlAbschrift.Clear()
            End If
            miAnzahlAbschriftOld = -1
        End If

        If Me.ChangePossible("chkKBdruck_CheckChngd") Then
            If Me.oDruckschemen.SchemaAktiv.SetValue(DSchemawerte.Mandant_Kurzbrief, Me.chkKBdruck.Checked) Then
                If oXPTrace.RADebugFlag Then
                    oXPTrace.Monitor("chkKBdruck_CheckChngd", "SetValue", "Result True")
                End If
                ' The save button is enabled only while the schema reports unsaved changes.
                Me.btnDruckschemaSpeichern.Enabled = Me.oDruckschemen.SchemaAktiv.Changed
            End If
        End If

    End Sub

    Private Sub XPComboAZ_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles XPComboAZ.SelectedIndexChanged

        Dim iItemCount As Integer = Me.XPComboAZ.GetSelectedItems.Count
        If iItemCount = 0 Then
            ' With nothing selected, the item at index 1 is selected again and counted as one, and
            ' the certified-copy count is left as it was.
            DirectCast(Me.XPComboAZ.Items(1), CboItem).ItemSelected = 1
            iItemCount = 1
        Else
            Me.txtAnzahlBeglaubigteAbschrift.Text = iItemCount.ToString
        End If
        Me.XPComboAZ.Text = "Auswahl: " & iItemCount.ToString
    End Sub

#End Region

End Class
