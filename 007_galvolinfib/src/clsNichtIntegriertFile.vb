' Reads and appends non-integrated bookings in the binary file steuer\abni.dat under the pool
' path, or under an alternative data path when one is given. A record holds an 8-character date, a
' Double amount, 5- and 8-character texts, four Doubles, 64- and 4-character texts, two Int32 and
' three Int16 values. Schreibe_nicht_integriert writes them in the order Lese_nicht_integriert
' reads them. Both methods retry file access up to ten times with 500 ms pauses and show a message
' box after the last failure.
Imports TALREVIK_HOST = galvolin.common.ramain

Public Class clsNichtIntegriertFile
    Implements iNichtintegiert
#Region "Variables"
    ''' <summary>
    ''' An empty string selects the pool path; it must not be Nothing, since both methods read its
    ''' Length.
    ''' </summary>
    Private m_AlternativerDatenpfad As String
#End Region
#Region "Konstrukter"
    Friend Sub New(ByVal AlternativerDatenpfad As String)
        Me.m_AlternativerDatenpfad = AlternativerDatenpfad
    End Sub
#End Region
#Region "Interface Funktionen"
    ''' <summary>
    ''' Returns an empty list when the file does not exist; otherwise it reads records until the
    ''' stream end.
    ''' </summary>
    Function Lese_nicht_integriert() As List(Of Aktenbuchung_Nichtintegriert) Implements iNichtintegiert.Lese_nicht_integriert

        Dim i As Integer
        Dim l_lst_buchungen As New List(Of Aktenbuchung_Nichtintegriert)
        Dim sDatname As String = TALREVIK_HOST.RARuntime.Instance.RAPlatz.sPoolPath & "\steuer\abni.dat"

        'Wenn ein alternativer Dateipfad angegeben wurde, dann verwenden.
        If Me.m_AlternativerDatenpfad.Length > 0 Then
            sDatname = Me.m_AlternativerDatenpfad & "\steuer\abni.dat"
        End If

        If IO.File.Exists(sDatname) Then

            While i < 10
                Try
                    Using fs As New IO.FileStream(sDatname, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite)
                        ' With Encoding.Default on a single-byte code page each ReadChars count
                        ' equals bytes, so a record spans 8 + 8 + 5 + 8 + 4 x 8 + 64 + 4 + 2 x 4 +
                        ' 3 x 2 = 143 bytes.
                        Using br As New IO.BinaryReader(fs, System.Text.Encoding.Default)

                            br.BaseStream.Position = 0

                            While br.BaseStream.Position < fs.Length

                                Dim clsNichtIntegriert As New Aktenbuchung_Nichtintegriert

                                With clsNichtIntegriert
                                    .dtDatum = DateValue(New String(br.ReadChars(8)))
                                    While Not IsDate(.dtDatum)
                                        br.BaseStream.Position += 89
                                        .dtDatum = DateValue(New String(br.ReadChars(8)))
                                    End While
                                    .rBetrag = br.ReadDouble()
                                    .sDiktatzeichen = TALREVIK_HOST.RARuntime.Instance.RAToAnsi(New String(br.ReadChars(5))).Trim
                                    .sAktennummer = New String(br.ReadChars(8))
                                    .rAuslagen = br.ReadDouble()
                                    .rGebühren = br.ReadDouble()
                                    .rFremdgeld = br.ReadDouble()
                                    .rMwStSatz = br.ReadDouble()
                                    .sBuchungstext = TALREVIK_HOST.RARuntime.Instance.RAToAnsi(New String(br.ReadChars(64))).Trim()
                                    .sWährung = New String(br.ReadChars(4))
                                    .lRsvd1 = br.ReadInt32()
                                    .lRsvd2 = br.ReadInt32()
                                    .iRsvd0 = br.ReadInt16()
                                    .iRsvd1 = br.ReadInt16()
                                    .iRsvd2 = br.ReadInt16()

                                    ' A positive iRsvd1 is appended as run number: account 45/07
                                    ' with 3 becomes 45/07-3.
                                    If .iRsvd1 > 0 Then
                                        .sAktennummer += "-" & .iRsvd1.ToString()
                                    End If

                                End With
                                l_lst_buchungen.Add(clsNichtIntegriert)
                            End While
                            Return l_lst_buchungen
                        End Using
                    End Using

                Catch ex As Exception
                    ' A failed attempt waits 500 ms and rereads from the file start; the tenth
                    ' failure shows the error and the method returns what the list holds.
                    i += 1
                    If i = 10 Then
                        MsgBox(ex.Message.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.Question Or MsgBoxStyle.SystemModal, "lese_nicht_integriert")
                    Else
                        TALREVIK_HOST.RARuntime.Instance.RABSleep(500)
                    End If
                End Try
            End While
        End If
        Return l_lst_buchungen

    End Function

    ''' <summary>
    ''' Appends one record: the stream is opened first with its own retries, then the write itself
    ''' is retried.
    ''' </summary>
    Function Schreibe_nicht_integriert(ByVal clsNichtintegriert As Aktenbuchung_Nichtintegriert) As Boolean Implements iNichtintegiert.Schreibe_nicht_integriert

        Dim fs As IO.FileStream = Nothing
        Dim bw As IO.BinaryWriter = Nothing
        Dim i As Integer
        Dim bDone As Boolean = False
        Dim _DateiName As String = String.Concat(TALREVIK_HOST.RARuntime.Instance.RAPlatz.sPoolPath, "\steuer\abni.dat")

        If Me.m_AlternativerDatenpfad.Length > 0 Then
            _DateiName = String.Concat(m_AlternativerDatenpfad, "\steuer\abni.dat")
        End If

        While i < 10
            Try
                ' OpenOrCreate creates a missing file; setting i to 10 ends the open loop on
                ' success.
                fs = New IO.FileStream(_DateiName, IO.FileMode.OpenOrCreate, IO.FileAccess.Write)
                i = 10
            Catch ex As Exception
                i += 1
                If i < 10 Then
                    TALREVIK_HOST.RARuntime.Instance.RABSleep(500)
                Else
                    MsgBox(ex.ToString)
                    Return False
                End If

            End Try
        End While

        i = 0
        While i < 10

            Try
                bw = New IO.BinaryWriter(fs)

                With bw
                    ' Positioning at the stream length makes each write an append.
                    .BaseStream.Position = fs.Length
                    ' The dd.MM.yy date fills the 8-character field the reader parses with
                    ' DateValue. Strings go through clsBuchen.ConvertString_ToByteArray with their
                    ' field width.
                    .Write(clsBuchen.ConvertString_ToByteArray(clsNichtintegriert.dtDatum.ToString("dd.MM.yy"), 8))
                    .Write(clsNichtintegriert.rBetrag)
                    .Write(clsBuchen.ConvertString_ToByteArray(clsNichtintegriert.sDiktatzeichen, 5))
                    .Write(clsBuchen.ConvertString_ToByteArray(clsNichtintegriert.sAktennummer, 8))
                    .Write(clsNichtintegriert.rAuslagen)
                    .Write(clsNichtintegriert.rGebühren)
                    .Write(clsNichtintegriert.rFremdgeld)
                    .Write(clsNichtintegriert.rMwStSatz)
                    .Write(clsBuchen.ConvertString_ToByteArray(clsNichtintegriert.sBuchungstext, 64))
                    .Write(clsBuchen.ConvertString_ToByteArray(clsNichtintegriert.sWährung, 4))
                    .Write(clsNichtintegriert.lRsvd0)
                    .Write(clsNichtintegriert.lRsvd1)
                    .Write(clsNichtintegriert.iRsvd0)
                    .Write(clsNichtintegriert.iRsvd1)
                    .Write(clsNichtintegriert.iRsvd2)
                    .Flush()
                    bDone = True
                    i = 10


                End With

            Catch ex As Exception
                i += 1
                If i < 10 Then
                    TALREVIK_HOST.RARuntime.Instance.RABSleep(500)

                Else
                    MsgBox(ex.ToString)
                    Return False
                End If

            Finally
                ' Writer and stream are closed after every attempt, whether it succeeded or not.
                bw.Close()
                fs.Close()
            End Try

        End While
        Return bDone
    End Function
#End Region
End Class
