' Shows a borderless attachment-selection dialog that lays out its own title bar, border and
' button strip on load, passes the case number to the embedded EgvP31 control and, if an
' attachment string was set, turns it into a command string for that control. The caller must set
' AnlagedateienString and Aktennummer before showing the form, because Load reads them once. OK
' copies EgvP31.Documents into the public Documents field before closing, while cancel closes
' without touching it. The title elements share drag-state fields to move the window, and the
' three checkboxes keep each other consistent.
Imports System.IO
Imports talrevik.central.user.interface.components
Imports galvolin.tvp.MSWord
Imports System.ComponentModel
<Description("Obsolete: durch WPF-Komponente Selvolio.Office.Controls.AttachmentDialog ersetzt.")> _
Public Class frmAttachments
    Public Shadows Event OnCenterDialog(ByVal sender As Object, ByVal e As CenterFormEventArgs)

    Public Documents As List(Of EGVPDocumentsItem)
    Property AnlagedateienString As String
    Property Aktennummer As String

    ''' <summary>
    ''' Mouse offset inside the title control where dragging started, set on the first left-button
    ''' move while bSchieb is False.
    ''' </summary>
    Private iXstart As Integer, iYstart As Integer
    Private bSchieb As Boolean = False

    Private Sub frmAttachments_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '-------------------------------------------------------------
        'Aufgabe   Formatierung für das neue localDialog
        '-------------------------------------------------------------
        panLine.Size = New Size(Width - 2, 32)
        panLine.BackColor = Color.DimGray
        panTitle.Size = New Size(panLine.Width, 32)

        Dim bWordImage As Boolean = False

        picTitle.Image = Helper.GetActualImageWord(bWordImage)

        If bWordImage Then
            picTitle.SizeMode = PictureBoxSizeMode.StretchImage
            picTitle.Size = New Size(24, 24)
            picTitle.Location = New Point(5, 5)
        Else
            picTitle.Location = New Point(5, 1)
        End If

        lblTitle.Text = "SELVOLIO Anlagenauswahl"
        ' Centers the label horizontally, e.g. form width 400 and label width 120 give x = 200 -
        ' 60 = 140.
        lblTitle.Location = New Point(CInt(Width / 2) - CInt(lblTitle.Width / 2), 7)
        picCancel.Location = New Point(Width - picCancel.Width, 0)

        ' The strip is inset by one pixel on the left, right and bottom so it does not cover the
        ' frame drawn in OnPaintBackground.
        XpsAbschluss1.Location = New Point(1, Height - XpsAbschluss1.Height - 1)
        XpsAbschluss1.Size = New Size(Width - 2, XpsAbschluss1.Height)

        EgvP31.grdDokumente.Rows.Add(1) 'persActenNr addiert immer 1
        EgvP31.AktennrControl1.Aktennummer = Aktennummer

        ' An empty case number is passed, so the command string built here never contains an Akte=
        ' part.
        If Not _AnlagedateienString Is Nothing Then
            AnlagedateienEintragen(String.Empty)
        End If

        chkOnePDF.Enabled = True
    End Sub

    Private Sub CenterDialog(ByVal sender As Object, ByVal e As MSWord.clsWordGEs.CenterDialogEventArgs)
        ' Wraps the form from the Word-side event arguments in CenterFormEventArgs so subscribers
        ' of OnCenterDialog receive it.
        RaiseEvent OnCenterDialog(sender, New CenterFormEventArgs(e.Form))
    End Sub

    Private Sub XpsAbschluss1_ButtonOKClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
        ' Documents is assigned only here, so after a cancel it keeps whatever value it had
        ' before.
        Documents = EgvP31.Documents
        Me.Close()
    End Sub

    Private Sub XpsAbschluss1_ButtonAbbruchClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick, picCancel.Click
        Me.Close()
    End Sub


    Protected Overrides Sub OnPaintBackground(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintBackground(e)

        ' Width - 1 and Height - 1 keep the right and bottom lines of the rectangle inside the
        ' drawable area.
        Dim r As Rectangle = New Rectangle(0, 0, Me.Width - 1, Me.Height - 1)
        e.Graphics.DrawRectangle(Pens.DimGray, r)
    End Sub

    Private Sub picCancel_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles picCancel.MouseHover
        picCancel.BackColor = Color.LightGray
        ToolTip2.SetToolTip(picCancel, "Abbruch + Schließen")
    End Sub

    Private Sub picCancel_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles picCancel.MouseLeave
        picCancel.BackColor = Color.White
        ToolTip2.SetToolTip(picCancel, Nothing)
    End Sub

    Private Sub Title_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblTitle.MouseMove, panTitle.MouseMove, picTitle.MouseMove
        ' The first left-button move only records the offset, and later moves shift the form by
        ' the difference. Pressing at (10,5) and moving to (30,8) moves the form 20 right and 3
        ' down. Any move without the left button ends the drag.
        If (e.Button = MouseButtons.Left) Then
            If bSchieb = False Then
                'Erstposition merken
                bSchieb = True
                iXstart = e.X
                iYstart = e.Y
            Else
                Me.Location = New Point(Left + e.X - iXstart, Top + e.Y - iYstart)
            End If
        Else
            bSchieb = False
        End If
    End Sub

    ''' <summary>
    ''' Entries in AnlagedateienString are separated by "@" and their fields by "|" as
    ''' path|label|optional sign flag. Entries with fewer than two fields or a missing file are
    ''' dropped. With both files present and parameter 13007 active, "C:\a.pdf|A1@C:\b.pdf|A2|n"
    ''' yields "Datei=C:\a.pdf|C:\b.pdf;Bezeichnung=A1|A2;Signieren=j|n".
    ''' </summary>
    Private Sub AnlagedateienEintragen(ByVal sAktenNr As String)
        Dim Anlagedateien() As String = Nothing
        Dim Druck() As String
        Dim Datei() As String
        Dim Bezeichnung() As String
        Dim signieren() As String = Nothing
        Dim listAnlagen As New List(Of String)
        Dim listBezeichnung As New List(Of String)
        Dim listSignieren As New List(Of String)
        Dim sbCommandoString As String = Nothing

        ' Any exception is swallowed, leaving EgvP31.CommandString as it was.
        Try
            Druck = Split(_AnlagedateienString, "@")

            For I As Integer = 0 To Druck.Length - 1
                Anlagedateien = Split(Druck(I), "|")
                'Sicherstellung, dass die Datei existiert
                If (Anlagedateien.Length >= 2) AndAlso (File.Exists(Anlagedateien(0))) Then
                    listAnlagen.Add(Anlagedateien(0))
                    listBezeichnung.Add(Anlagedateien(1))
                    ' A missing third field defaults to "j". The list is filled only while the
                    ' parameter is active, so it stays parallel to listAnlagen.
                    If Helper.AufParameterAktiv(13007, 0) Then 'Parameter 13007
                        If Anlagedateien.Length = 3 Then
                            listSignieren.Add(Anlagedateien(2))
                        Else
                            listSignieren.Add("j")
                        End If
                    End If
                End If
            Next

            ' When no entry survives, Count - 1 is -1 and the arrays have zero length.
            Datei = New String(listAnlagen.Count - 1) {}
            Bezeichnung = New String(listBezeichnung.Count - 1) {}
            If Helper.AufParameterAktiv(13007, 0) Then 'Parameter 13007
                signieren = New String(listSignieren.Count - 1) {}
                listSignieren.CopyTo(signieren)
            End If
            listAnlagen.CopyTo(Datei)
            listBezeichnung.CopyTo(Bezeichnung)

            If Not String.IsNullOrEmpty(sAktenNr) Then
                sbCommandoString = "Akte=" & sAktenNr & ";"
            End If

            'CommandoString füllen
            If (listAnlagen.Count > 0) Then
                sbCommandoString = sbCommandoString & "Datei=" & Join(Datei, "|") & ";" & _
                                   "Bezeichnung=" & Join(Bezeichnung, "|")
                If Helper.AufParameterAktiv(13007, 0) Then 'Parameter 13007
                    sbCommandoString = sbCommandoString & ";Signieren=" & Join(signieren, "|")
                End If
            End If

            If Not String.IsNullOrEmpty(sbCommandoString) Then
                EgvP31.CommandString = sbCommandoString
            End If

        Catch ex As Exception
        End Try

    End Sub

    Private Sub chkAnlageGesammelt_CheckStateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkAnlageGesammelt.CheckStateChanged
        ' Unchecking the collected option clears both dependent options. Checking either of them
        ' sets it again, so neither can stay checked without it.
        If chkAnlageGesammelt.Checked = False Then
            chkOnePDF.Checked = False
            chkAnlagestempelBemerkung.Checked = False
        End If
    End Sub

    Private Sub chkAnlagestempelBemerkung_CheckStateChanged(sender As Object, e As EventArgs) Handles chkAnlagestempelBemerkung.CheckStateChanged
        If chkAnlagestempelBemerkung.Checked = True Then
            chkAnlageGesammelt.Checked = True
        End If
    End Sub

    Private Sub chkOnePDF_CheckStateChanged(sender As Object, e As EventArgs) Handles chkOnePDF.CheckStateChanged
        If chkOnePDF.Checked = True Then
            chkAnlageGesammelt.Checked = True
        End If
    End Sub

End Class
