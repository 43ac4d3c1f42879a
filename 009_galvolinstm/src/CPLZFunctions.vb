' Reads the distinct area codes from the PLZTmp table of a password-protected .mdb file under the
' data path and returns them as strings. Each code appears once as stored and once more in
' international form with its leading zeros removed. A new connection is opened and closed on
' every read of the property, and any error is reported in a message box rather than thrown.
Imports System.Collections.Generic

Imports galvolin.common.ramain
Imports System.Data.OleDb
Imports System.IO

Friend Class CPLZFunctions

    Public ReadOnly Property Vorwahlen() As List(Of String)
        Get

            Dim vorwahlen_connection As OleDbConnection
            Dim vorwahlen_command As OleDbCommand
            Dim reader As OleDbDataReader
            Dim vorwahlenListe As New List(Of String)
            Dim vorwahl As String = String.Empty
            Try


                vorwahlen_connection = New OleDbConnection


                ' The 4.0 OLE DB provider is only available to 32-bit processes, so a 64-bit
                ' process uses the 12.0 provider; both open the same raplz.mdb file.
                If Environment.Is64BitProcess Then
                    vorwahlen_connection.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;" & _
                                            "Data Source=" & Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mdb\raplz.mdb") & ";" & _
                                            "Jet OLEDB:Database Password=<DB_PASSWORD>;"
                Else

                    vorwahlen_connection.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;" & _
                                            "Data Source=" & Path.Combine(RARuntime.Instance.RAPlatz.sDatPath, "mdb\raplz.mdb") & ";" & _
                                            "Jet OLEDB:Database Password=<DB_PASSWORD>;"
                End If


                vorwahlen_connection.Open()

                If (vorwahlen_connection.State And ConnectionState.Open) = ConnectionState.Open Then

                    vorwahlen_command = vorwahlen_connection.CreateCommand()

                    vorwahlen_command.CommandText = "SELECT DISTINCT Vorwahl FROM PLZTmp ORDER BY Vorwahl"
                    reader = vorwahlen_command.ExecuteReader()
                    While reader.Read

                        vorwahl = reader.Item(0).ToString().Trim()

                        ' Each code is added twice, as read and in "+49 (...)" form. Example:
                        ' "0301" adds "0301", then has its zero stripped and adds "+49 (301)". A
                        ' code of only zeros such as "00" becomes empty and adds just "00".
                        vorwahlenListe.Add(vorwahl)

                        Do While (vorwahl.IndexOf("0") = 0)
                            vorwahl = vorwahl.Substring(1)
                        Loop

                        vorwahl = vorwahl.Trim()

                        If Not (String.IsNullOrEmpty(vorwahl)) Then
                            vorwahl = "+49 (" & vorwahl & ")"
                            vorwahlenListe.Add(vorwahl)
                        End If
                    End While

                    reader.Close()

                    vorwahlen_connection.Close()

                End If

            Catch ex As Exception
                ' Any failure, including a failed Open, ends up here. The message box shows
                ' message and stack trace, and the codes collected so far are returned, possibly
                ' an empty list.
                System.Windows.Forms.MessageBox.Show(ex.Message & Environment.NewLine & ex.StackTrace, "Funktion: CPLZFunctions.Vorwahlen", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Exclamation)
            End Try
            Return vorwahlenListe
        End Get

    End Property

End Class
