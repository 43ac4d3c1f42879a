' Enables the OK and cancel buttons of the closing panel, and reads text from the last
' tab-separated column of a combo box entry.
Imports Selvolio.Central.Help
Namespace kurzbrief.ui
Partial Public Class frmKurzbriefMandant
    Inherits System.Windows.Forms.Form



    Private Sub PruefeAufOK()
        Try

            If (mbOKwaereMoeglich) Then

                If ((Helper.AufParameterAktiv(283, 0) = True) And Not mbELOstattEAkte And optEnde.Checked = False) Then
                    If (XpsAbschluss1.CheckBoxEAkteChecked = True) Then
                    Else
                        If XpsAbschluss1.CheckBoxDruckenChecked = True Then
                        End If
                    End If
                End If
            End If

            XpsAbschluss1.ButtonOKEnabled = True
            XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idOK).SetImage(My.Resources.EMP_gomaem)

            XpsAbschluss1.Button(galvolin.ui.XPSAbschluss.btnIds.idAbbruch).Enabled = True
        Catch exp As Exception
            ' Any failure is shown in a message box titled with the method name instead of
            ' propagating.
            MsgBox(Err.Description, MsgBoxStyle.Exclamation, "PruefeAufOK")
        End Try
    End Sub


    Private Function GetKBText() As String
        Dim s As String = cmbOrg0.Text
        ' Takes everything after the last tab, so "12\tAbc\tText" gives "Text"; with no tab,
        ' InStrRev returns 0 and the whole string is returned.
        Return Mid(s, InStrRev(s, vbTab) + 1)
    End Function

End Class
End Namespace
