Imports System.IO

Namespace Global.SELVOLIO.EBrief.AutoComplete

    ''' <summary>
    ''' Keeps the recipient index for the letter program's auto-completion: one line per pool and
    ''' address number (pool folder, address number, time of the last change) in RCPITEMS.TXT of
    ''' the data path. The pool folder is empty for the default pool.
    ''' </summary>
    Public Class ExternalAutoCompleteHelper

        ''' <summary>Inserts the entry of the address, or renews it when the pool already holds it.</summary>
        Public Sub AddOrUpdateRCPItem(ByVal datPath As String, ByVal poolFolderName As String, ByVal addressNr As Integer)
            Dim sDatei As String = Path.Combine(datPath, "RCPITEMS.TXT")
            Dim sSchluessel As String = poolFolderName & vbTab & addressNr.ToString() & vbTab
            Dim zeilen As New List(Of String)
            If File.Exists(sDatei) Then zeilen.AddRange(File.ReadAllLines(sDatei))
            zeilen.RemoveAll(Function(z) z.StartsWith(sSchluessel))
            zeilen.Add(sSchluessel & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
            File.WriteAllLines(sDatei, zeilen)
        End Sub

    End Class

End Namespace
