' A dialog that loads the case files that have documents from a source data source and shows them
' in a checkable tree, grouped first by status and then by year. The user checks entries and picks
' a target folder. OK then runs Start, which checks the folder and copies the documents of each
' checked entry into the destination data source, writing a log file and advancing a progress bar.
' m_CountChecks is kept current by the check events and sizes that progress bar, and m_bExporting
' locks the tree while the export runs.
Imports System.IO
Imports galvolin.bu.dms.Data.DataSources

Friend Class DMSImExport
  Inherits Global.galvolin.ui.XPForm

  ''' <summary>
  ''' Goes up or down on every AfterCheck, so year and status nodes count as well as leaf entries.
  ''' Checking a year node with three entries adds 4.
  ''' </summary>
  Private m_CountChecks As Integer = 0
  ''' <summary>
  ''' True only while Start runs; TreeAkten_BeforeCheck reads it to block any check change during
  ''' the export.
  ''' </summary>
  Private m_bExporting As Boolean
  Private m_DataSource_Source As bu.dms.Data.DataSources.DMSDocumentDataSourceBase
  Private m_DataSource_Destination As bu.dms.Data.DataSources.DMSDocumentDataSourceBase

  Public Sub New(ByVal source As bu.dms.Data.DataSources.DMSDocumentDataSourceBase,
                 ByVal destination As bu.dms.Data.DataSources.DMSDocumentDataSourceBase)

    InitializeComponent()

    ' Initialisierungen nach dem Aufruf von InitializeComponent() hinzufügen.
    m_DataSource_Source = source
    m_DataSource_Destination = destination
  End Sub

  Public Sub MyDispose()
  End Sub

  Protected Overrides Sub OnShown(e As EventArgs)
    MyBase.OnShown(e)

    FillAktenTree()
  End Sub

  Private Sub XpsAbschluss1_ButtonAbbruchClick(sender As System.Object, e As System.EventArgs) Handles XpsAbschluss1.ButtonAbbruchClick
    DialogResult = Windows.Forms.DialogResult.Cancel
    Close()
  End Sub

  Private Sub XpsAbschluss1_ButtonOKClick(sender As System.Object, e As System.EventArgs) Handles XpsAbschluss1.ButtonOKClick
    If Start() Then
      DialogResult = Windows.Forms.DialogResult.OK
      Close()
    End If
  End Sub

  Private Sub TreeAkten_AfterCheck(sender As Object, e As System.Windows.Forms.TreeViewEventArgs) Handles TreeAkten.AfterCheck
    ' Only status and year nodes have no Tag. Setting each child's Checked raises AfterCheck for
    ' that child, so a status node's check reaches its years and then every entry below them.
    If e.Node.Tag Is Nothing Then
      'Knoten wurde nicht direkt angeklickt
      For Each item As TreeNode In e.Node.Nodes
        item.Checked = e.Node.Checked
      Next
    End If
    m_CountChecks += If(e.Node.Checked, 1, -1)
  End Sub

  Private Sub btnBrowseFolder_Click(sender As Object, e As EventArgs) Handles btnBrowseFolder.Click
    If FolderBrowserDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
      txtDestFolder.Text = FolderBrowserDialog1.SelectedPath
    End If
  End Sub

  Protected Overrides Sub OnLoad(e As EventArgs)
    MyBase.OnLoad(e)

  End Sub

  Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
    ' F1 without Shift is marked handled and gets no further handling here.
    If (e.KeyCode = Keys.F1 And e.Shift = False) Then
      e.Handled = True
      Exit Sub
    End If

    ' YES reaches OK and NO reaches Cancel only while that button is enabled. Start disables
    ' XpsAbschluss1, so these keys do nothing during an export.
    Select Case New galvolin.common.ramain.RAclsRAKeys().RA_Keys(True, e)
      Case galvolin.common.ramain.enumRAKeysReturn.YES
        'enter-key
        If XpsAbschluss1.ButtonOKEnabled Then XpsAbschluss1_ButtonOKClick(Me, e)
      Case galvolin.common.ramain.enumRAKeysReturn.NO
        'esc-key
        If XpsAbschluss1.ButtonCancelEnabled Then XpsAbschluss1_ButtonAbbruchClick(Me, e)
    End Select
  End Sub

  ''' <summary>
  ''' Returns True only if the folder exists, either already or after the user agrees to let it be
  ''' created. An exception from the existence check is shown and returns False.
  ''' </summary>
  Private Function ValidateData() As Boolean
    Dim bValid As Boolean = False

    Try
      bValid = galvolin.common.ramain.RARuntime.Instance.RADirExist(txtDestFolder.Text)
    Catch ex As Exception
      MessageBox.Show(ex.Message, "Zielordner")
      txtDestFolder.Focus()
      Return bValid
    End Try
    If bValid = False Then
      If MessageBox.Show("Der eingegebene Pfad existiert nicht. Soll dieser automatisch erstellt werden?",
                         "Zielordner", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) =
          Windows.Forms.DialogResult.Yes Then
        galvolin.common.ramain.RARuntime.Instance.RACreatePath(txtDestFolder.Text)
        ' Checks again after creating the path, so a creation that left no folder still fails
        ' validation.
        bValid = galvolin.common.ramain.RARuntime.Instance.RADirExist(txtDestFolder.Text)
      Else
        txtDestFolder.Focus()
      End If
    End If
    Return bValid
  End Function

  ''' <summary>
  ''' Runs from OnShown, so the tree is built once the form is on screen.
  ''' </summary>
  Private Sub FillAktenTree()
    Dim Akten = m_DataSource_Source.GetAktenWithDocuments()
    Dim rootNodeArchiv = New TreeNode("Abgelegte Akten")
    rootNodeArchiv.Name = "AA"
    rootNodeArchiv.Expand()
    TreeAkten.Nodes.Add(rootNodeArchiv)
    Dim rootNodeLaufende = New TreeNode("Laufende Akten")
    rootNodeLaufende.Name = "LA"
    TreeAkten.Nodes.Add(rootNodeLaufende)
    Dim rootNodeUnbekannte = New TreeNode("Unbekannte Akten")
    rootNodeUnbekannte.Name = "UA"
    TreeAkten.Nodes.Add(rootNodeUnbekannte)

    For Each akt In Akten
      ' Leaf nodes hold the Aktennummer in Tag. Tag is what AfterCheck and Start use to tell
      ' entries apart from group nodes.
      Dim node = New TreeNode(String.Format("{0} - {1}", akt.Akte(False), akt.AktenKurzInfo))
      node.Tag = akt
      node.Name = akt.ToString()
      Dim strJahr = akt.Jahrgang4.ToString()
      ' Invalid entries go under "UA". Valid ones go under "AA" if archived, otherwise "LA".
      Dim rootNode = If(akt.IsValid, If(akt.IstAbgelegt, rootNodeArchiv, rootNodeLaufende), rootNodeUnbekannte)

      ' Year nodes are keyed by the Jahrgang4 string. The first entry of a year creates the node
      ' with that entry as its first child, and later entries of that year are added under it.
      If rootNode.Nodes.ContainsKey(strJahr) = False Then
        Dim NodeJahr = New TreeNode("Jahr " & CInt(akt.Jahrgang4), New TreeNode() {node})
        NodeJahr.Name = strJahr
        rootNode.Nodes.Add(NodeJahr)
      Else
        rootNode.Nodes(strJahr).Nodes.Add(node)
      End If
    Next

    ' Status nodes that got no years are removed, so the tree shows only groups that have entries.
    If rootNodeArchiv.Nodes.Count = 0 Then rootNodeArchiv.Remove() Else rootNodeArchiv.Expand()
    If rootNodeLaufende.Nodes.Count = 0 Then rootNodeLaufende.Remove() Else rootNodeLaufende.Expand()
    If rootNodeUnbekannte.Nodes.Count = 0 Then rootNodeUnbekannte.Remove() Else rootNodeUnbekannte.Expand()
    TreeAkten.Sort()
  End Sub

  ''' <summary>
  ''' Controls are disabled before validation and enabled again on every path. The return value
  ''' reflects only folder validation, so a valid folder closes the dialog even when nothing was
  ''' checked or an error message was shown.
  ''' </summary>
  Private Function Start() As Boolean
    m_bExporting = True
    XpsAbschluss1.Enabled = False
    btnBrowseFolder.Enabled = False
    txtDestFolder.Enabled = False

    Dim bValid = ValidateData()
    If bValid = True AndAlso m_CountChecks > 0 Then
      Try
        m_DataSource_Destination.DMSArchivPath = txtDestFolder.Text

        ' The archive subfolder must exist before the log file can be created inside it.
        galvolin.common.ramain.RARuntime.Instance.RACreatePath(Path.Combine(m_DataSource_Destination.DMSArchivPath,
                                                                            m_DataSource_Destination.DataArchivRelativeSubDir))

        ' The log name carries a timestamp with a 12-hour "hh", and the writer opens in append
        ' mode.
        Dim strLtfPath = Path.Combine(Path.Combine(m_DataSource_Destination.DMSArchivPath,
                                                   m_DataSource_Destination.DataArchivRelativeSubDir),
                                      String.Format("ExportLog_{0}.log", DateTime.Now.ToString("yyyyMMdd_hh.mm.ss")))
        Using logwritter As New StreamWriter(strLtfPath, True)
          Try
            Using readConnection = New Data.DataSources.WriteConnection(m_DataSource_Destination)
              With logwritter
                .WriteLine(New String(">"c, 30))
                .WriteLine(String.Format("{0}: DMS-Datenexport durch Benutzer {1} ({2})",
                                         DateTime.Now.ToString(), galvolin.common.ramain.RARuntime.Instance.RABenutzer.lNummer,
                                         galvolin.common.ramain.RARuntime.Instance.RABenutzer.sName))
                Dim iCounter As Integer = 0
                With Me.XpsAbschluss1
                  .ProgBarMin = 0
                  .ProgBarValue = 0
                  .ProgBarMax = m_CountChecks
                  .ProgBarVisible = True
                End With

                ' Walks exactly three levels (status, year, entry), which matches the layout
                ' FillAktenTree builds.
                For Each rootNode As TreeNode In TreeAkten.Nodes
                  For Each jahrNode As TreeNode In rootNode.Nodes
                    For Each subNode As TreeNode In jahrNode.Nodes
                      If subNode.Checked AndAlso subNode.Tag IsNot Nothing Then
                        ' Expanding, scrolling to the node and refreshing shows the user which
                        ' entry is being exported.
                        rootNode.Expand()
                        jahrNode.Expand()
                        subNode.EnsureVisible()
                        TreeAkten.Refresh()
                        Dim akt = DirectCast(subNode.Tag, Data.Aktennummer)
                        Using lstDocs = New Data.DMSDocumentList(m_DataSource_Source)
                          ' Entries whose query returns no documents write no log line and do not
                          ' advance the progress bar. The bar can therefore stop short of
                          ' m_CountChecks, which also counts group nodes.
                          If (lstDocs.QueryDocuments(Nothing, akt, CStr(Nothing)) > 0) Then
                            Dim iCount = lstDocs.Export(m_DataSource_Destination)
                            Tools.EA_DeBug("Start", "DMSImExport", "Akte=" & akt.ToString(), "Exported=" & iCount)

                            .WriteLine(String.Format("{0}: zur Akte '{1}' wurden {2} Dokumente exportiert",
                                                     DateTime.Now.ToString(), akt.ToString(), iCount))
                            iCounter += 1
                            XpsAbschluss1.ProgBarValue = iCounter
                          End If
                        End Using
                      End If
                    Next
                  Next
                Next
                ' Reached only when the loop finishes; an exception skips it and the closing log
                ' marker.
                XpsAbschluss1.Visible = False
                .WriteLine(New String("<"c, 30))
              End With
            End Using
          Catch ex As Exception
            ' Reports errors from the export loop. The log writer is still disposed when the outer
            ' Using exits.
            Tools.ErrorMessageWithMessagebox(ex)
          End Try
        End Using
      Catch ex As Exception
        Tools.ErrorMessageWithMessagebox(ex)
      End Try
    End If

    XpsAbschluss1.Enabled = True
    btnBrowseFolder.Enabled = True
    txtDestFolder.Enabled = True
    m_bExporting = False

    Return bValid
  End Function

  Private Sub TreeAkten_BeforeCheck(sender As Object, e As System.Windows.Forms.TreeViewCancelEventArgs) _
    Handles TreeAkten.BeforeCheck
    ' Cancels user checks as well as the cascading ones from AfterCheck while m_bExporting is set.
    If m_bExporting Then e.Cancel = True
  End Sub
End Class
