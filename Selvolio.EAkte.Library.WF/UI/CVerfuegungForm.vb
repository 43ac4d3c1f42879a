' Selvolio.EAkte.Library.WF (no part holds it): the classic Verfügung and Notiz dialogs of a document.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports galvolin.common.ramain
Imports Selvolio.EAkte.Library.WF.Data

Namespace UI

    ''' <summary>
    ''' Edits the Verfügungen of a document in a grid: recipient (user number), text, done and
    ''' instant message. New rows come from the current user.
    ''' </summary>
    Public Class CVerfuegungForm

        ''' <summary>Edits doc.Verfuegungen in place; True when the user confirmed.</summary>
        Public Function editVerfuegungenClassicForm(doc As Document) As Boolean
            If doc.Verfuegungen Is Nothing Then doc.Verfuegungen = New List(Of Verfuegung)
            Dim edited = ShowGrid(doc, doc.Verfuegungen)
            If edited Is Nothing Then Return False
            doc.Verfuegungen.Clear()
            doc.Verfuegungen.AddRange(edited)
            Return True
        End Function

        ''' <summary>The edited list (existing entries kept, new ones added, removed ones left out); Nothing when cancelled.</summary>
        Public Function editExistingVerfuegungenClassicForm(doc As Document, lstOld As List(Of Verfuegung)) As List(Of Verfuegung)
            Return ShowGrid(doc, If(lstOld, New List(Of Verfuegung)))
        End Function

        Private Shared Function ShowGrid(doc As Document, items As List(Of Verfuegung)) As List(Of Verfuegung)
            Dim list As New BindingList(Of Verfuegung)(New List(Of Verfuegung)(items)) With {.AllowNew = True, .AllowRemove = True}
            AddHandler list.AddingNew, Sub(s, e) e.NewObject = New Verfuegung With {.FromUserId = CShort(RARuntime.Instance.RABenutzer.lNummer), .Date = Now}
            Using frm As New Form With {.Text = "Verfügungen - " & doc.sBemerkung, .Size = New Size(640, 360), .StartPosition = FormStartPosition.CenterParent}
                Dim grid As New DataGridView With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .DataSource = list}
                grid.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "An", .DataPropertyName = "ToUserId", .Width = 60})
                grid.Columns.Add(New DataGridViewTextBoxColumn With {.HeaderText = "Text", .DataPropertyName = "Text", .AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill})
                grid.Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = "Erledigt", .DataPropertyName = "IsErledigt", .Width = 60})
                grid.Columns.Add(New DataGridViewCheckBoxColumn With {.HeaderText = "Sofortnachricht", .DataPropertyName = "isAlsSofortnachricht", .Width = 90})
                AddOkCancel(frm)
                frm.Controls.Add(grid)
                If frm.ShowDialog() <> DialogResult.OK Then Return Nothing
            End Using
            Return list.Where(Function(v) Not String.IsNullOrEmpty(v.Text) OrElse v.DMSVerfuegungRecordID > 0).ToList()
        End Function

        Friend Shared Sub AddOkCancel(frm As Form)
            Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 36}
            Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
            Dim cancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel}
            panel.Controls.AddRange({cancel, ok})
            frm.AcceptButton = ok
            frm.CancelButton = cancel
            frm.Controls.Add(panel)
        End Sub
    End Class

    ''' <summary>Adds a Notiz (RTF text) of the current user to a document.</summary>
    Public Class CNotizForm

        ''' <summary>True when a non-empty note was entered and added to doc.Notizen.</summary>
        Public Function editNotizClassicForm(doc As Document) As Boolean
            If doc.Notizen Is Nothing Then doc.Notizen = New List(Of Notiz)
            Using frm As New Form With {.Text = "Notiz - " & doc.sBemerkung, .Size = New Size(480, 320), .StartPosition = FormStartPosition.CenterParent}
                Dim box As New RichTextBox With {.Dock = DockStyle.Fill}
                CVerfuegungForm.AddOkCancel(frm)
                frm.Controls.Add(box)
                If frm.ShowDialog() <> DialogResult.OK OrElse box.TextLength = 0 Then Return False
                doc.Notizen.Add(New Notiz With {.FromUserId = CShort(RARuntime.Instance.RABenutzer.lNummer), .Date = Now, .RTFText = box.Rtf})
            End Using
            Return True
        End Function
    End Class
End Namespace
