' Dialog that lists a contact's main and representative addresses and lets the user pick one, or
' several when bMultiSelect is set before showing it. Callers fill colVertreter, show the form,
' and afterwards read bOK plus either lSelectedAdresse or colAdressen. Both buttons set these
' fields before disposing the form, so the results remain readable on the object.
Imports System.Windows.Forms
Public Class frmVertreterListe
    Public colVertreter As colVertreterliste
    Public colAdressen As Collection
    Public bOK As Boolean
    Public bMultiSelect As Boolean
    Public lSelectedAdresse As Integer

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        bMultiSelect = False
        mbHilfe = False

    End Sub
    Dim mbHilfe As Boolean
    Dim msHelpFile As String


    Private Sub frmVertreterListe_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim sListeneintrag As String
        Dim bKorrespondenzMitGefunden As Boolean
        bKorrespondenzMitGefunden = False


        ' Only the list matching the selection mode is filled; the other one is hidden.
        If bMultiSelect Then
            lstMehrfachAuswahl.Items.Clear()
            lstVertreter.Visible = False
        Else
            lstVertreter.Items.Clear()
            lstMehrfachAuswahl.Visible = False
        End If

        For Each clsVA As clsVertreterAdr In colVertreter
            If clsVA.bHauptAdresse Then
                sListeneintrag = "Hauptadresse ->"
            Else
                sListeneintrag = "Vertreteradresse ->"
            End If
            ' Each entry holds the label, address number and name separated by tabs, added in
            ' colVertreter order, so list positions match collection positions.
            sListeneintrag = sListeneintrag & vbTab & clsVA.clsAdresse.Nr & vbTab & clsVA.clsAdresse.Nach_Vorname
            If bMultiSelect Then
                lstMehrfachAuswahl.Items.Add(sListeneintrag)
            Else
                lstVertreter.Items.Add(sListeneintrag)
            End If
            ' Only the first address flagged for correspondence is preselected.
            If clsVA.bKorrespondenzMitDieser And Not bKorrespondenzMitGefunden Then
                If bMultiSelect Then
                    lstMehrfachAuswahl.SetSelected(lstMehrfachAuswahl.Items.Count - 1, True)
                Else
                    lstVertreter.SelectedIndex = lstVertreter.Items.Count - 1
                End If
                bKorrespondenzMitGefunden = True
            End If
        Next
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
        bOK = False
        ' 0 tells the caller that nothing was chosen.
        lSelectedAdresse = 0
        Me.Dispose()
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        Dim ix As Integer
        bOK = True
        'Vertreteradresse weitergeben
        If bMultiSelect Then
            colAdressen = New Collection
            For ix = 0 To lstMehrfachAuswahl.SelectedIndices.Count - 1
                ' Selected list positions index colVertreter directly, relying on the order built
                ' in the load handler.
                colAdressen.Add(colVertreter.Item(lstMehrfachAuswahl.SelectedIndices.Item(ix)).clsAdresse)
            Next
        Else
            ' Stored 1-based; with nothing selected, SelectedIndex is -1, giving 0, the same value
            ' as cancelling.
            lSelectedAdresse = lstVertreter.SelectedIndex + 1
        End If
        Me.Dispose()
    End Sub
End Class
