' Keeps a JSON journal of the inserted correction info lines, one record per line, in a single
' file under the pool path. Schreiben reads the whole list through Lesen, optionally drops records
' with the same file number, appends the new record and rewrites the file through Serialisieren,
' which holds a lock file while writing. Read and write failures are shown in a message box
' instead of being thrown.
Imports System.IO
Imports Newtonsoft.Json
Imports galvolin.common
Public Class clsKorrekturInfo1916ProtokollRecord

    ''' <summary>
    ''' The short property names become the JSON keys in the journal file, so renaming them changes
    ''' the file format.
    ''' </summary>
    Public Property A As String = "" 'Aktennummer
    Public Property D As Long = 0 'Datum der Zahlung in Ticks
    Public Property B19 As Decimal = 0 'Brutto zu 19%
    Public Property N19 As Decimal = 0 'Netto zu 19%
    Public Property U19 As Decimal = 0 'Umsatzsteuer zu 19%
    Public Property T As String = ""

End Class

Public Class clsKorrekturInfo1916Protokoll


    Public Function Lesen() As List(Of clsKorrekturInfo1916ProtokollRecord)

        Try

            ' A missing file counts as an empty journal, as does any read error caught below.
            If Not IO.File.Exists(clsKorrekturInfo1916Protokoll.PfadUndDateiName) Then
                Return New List(Of clsKorrekturInfo1916ProtokollRecord)
            End If

            Dim serialier As New JsonSerializer()

            Using reader As New StreamReader(clsKorrekturInfo1916Protokoll.PfadUndDateiName)
                Using jsonReader As New JsonTextReader(reader)
                    Dim lst = serialier.Deserialize(Of List(Of clsKorrekturInfo1916ProtokollRecord))(jsonReader)
                    Return lst
                End Using
            End Using

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return New List(Of clsKorrekturInfo1916ProtokollRecord)

    End Function

    Public Function Schreiben(JSonProtokollDatensatz As clsKorrekturInfo1916ProtokollRecord, Bereinigen As Boolean) As Boolean


        Dim PfadUndDateiName As String

        Try
            PfadUndDateiName = clsKorrekturInfo1916Protokoll.PfadUndDateiName

            Dim curProtRec = JSonProtokollDatensatz
            ' A record without a file number is not stored, yet the call still reports success.
            If curProtRec Is Nothing OrElse String.IsNullOrEmpty(curProtRec.A) Then Return True


            Dim lst = Lesen()
            ' Removal matches on A only, so every earlier record of that file number goes,
            ' whatever its date.
            If Bereinigen Then lst.RemoveAll(Function(x) x.A = curProtRec.A)
            lst.Add(curProtRec)
            Serialisieren(PfadUndDateiName, lst)

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
        End Try

        Return False
    End Function

    Public Function Serialisieren(PfadUndDateiname As String, RecordListe As List(Of clsKorrekturInfo1916ProtokollRecord)) As Boolean

        Try

            Using locker As New common.out.Locks.FileLock(PfadUndDateiname & ".Lck")

                ' Waits for the lock file in 250 ms steps, pumping window messages with DoEvents
                ' so the UI keeps responding; there is no timeout.
                Do Until locker.Lock()
                    Threading.Thread.Sleep(250)
                    Application.DoEvents()
                Loop

                ' The StreamWriter overwrites the file, so the list passed in must be the complete
                ' journal.
                Using textwriter As New StreamWriter(PfadUndDateiname)
                    Dim JSONWriter As New JsonTextWriter(textwriter)
                    Dim serializer As New JsonSerializer With {
                .PreserveReferencesHandling = PreserveReferencesHandling.None,
                .TypeNameHandling = TypeNameHandling.None,
                .Formatting = Formatting.Indented
            }
                    serializer.Serialize(JSONWriter, RecordListe)
                    JSONWriter.Flush()
                End Using

                locker.Unlock()

            End Using


            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
            Return False
        End Try
    End Function


    Public Shared Function PfadUndDateiName() As String

        Return galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\corona-hilfe-journal.json"

    End Function

End Class
