' Loads and saves account labels with suggested VAT rates, kept in a fixed-width file of 30-byte
' records under the pool path. GetPathForFileWithData picks the file and switches to a PRNEU
' directory tree when a setting and the directory layout call for it. GetReferatArten decodes the
' records into a ReferatArten dictionary keyed from 1, and SetReferatArten rewrites the whole file
' from such a dictionary. Both directions use the shared code page 850 encoding, so one character
' is one byte and the 24 plus 6 field widths hold in bytes.
Imports galvolin.common
Imports galvolin.common.ramain
Imports System.IO
Imports System.Text

Namespace ReferatArten

    ''' <summary>
    ''' One record of the file: Nummer is its 1-based position, and MwStVorschlag 0 stands for a
    ''' blank or unreadable rate field.
    ''' </summary>
    Public Class ReferatArt
        Private m_Nummer As Int32
        Private m_Kontobezeichnung As String
        Private m_MwStVorschlag As Double

        Public Property Nummer() As Int32
            Get
                Return m_Nummer
            End Get
            Set(ByVal nummervalue As Int32)
                m_Nummer = nummervalue
            End Set
        End Property

        Public Property Kontobezeichnung() As String
            Get
                Return m_Kontobezeichnung
            End Get
            Set(ByVal kontobezeichnungvalue As String)
                m_Kontobezeichnung = kontobezeichnungvalue
            End Set
        End Property

        Public Property MwStVorschlag() As Double
            Get
                Return m_MwStVorschlag
            End Get
            Set(ByVal mwstvorschlagvalue As Double)
                m_MwStVorschlag = mwstvorschlagvalue
            End Set
        End Property
    End Class

    ''' <summary>
    ''' When built by GetReferatArten, each key equals the Nummer of its ReferatArt.
    ''' </summary>
    Public Class ReferatArten
        Inherits Dictionary(Of Int32, ReferatArt)
    End Class

    Public Class ReferatArtenController
        'Encoding für Datei
        Private Shared m_EncodingForFile As Encoding = Encoding.GetEncoding(850)

        ''' <summary>
        ''' Returns the full path of the data file. The PRNEU layout is used only when RADat(247)
        ''' contains "J", PRNEU and PRNEU\BETREFF exist below the pool path, and some directory
        ''' matching PRNEU\???? holds a file matching PR-????.???.
        ''' </summary>
        Private Shared Function GetPathForFileWithData() As String
            Dim sReferateName As String = RARuntime.Instance.RABildeReferateName()
            Dim bUseNewReferate As Boolean = False
            If InStr(RARuntime.Instance.RADat(247), "J") > 0 Then   '## RECHNUNGS-PLUS NEUE BILD-STRUKTUR
                If RARuntime.Instance.RADirExist(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "PRNEU") <> 0 Then
                    If RARuntime.Instance.RADirExist(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "PRNEU\BETREFF") <> 0 Then
                        sReferateName = Dir(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "PRNEU\????", FileAttribute.Directory)
                        ' Dir() without arguments continues the previous enumeration. The loop
                        ' skips "." and ".." and stops at the first matching directory or when Dir
                        ' returns an empty string.
                        Do While Len(sReferateName) <> 0
                            If (sReferateName <> "." And sReferateName <> "..") AndAlso (RARuntime.Instance.RAFileExist(RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & "PRNEU\" & sReferateName & "\PR-????.???") <> 0) Then
                                bUseNewReferate = True
                                Exit Do
                            End If
                            sReferateName = Dir()
                        Loop
                    End If
                End If
            End If
            ' A leading backslash on the name is removed before the name is appended to the pool
            ' path.
            Dim readclient As String = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sPoolPath) & If(Left(sReferateName, 1) = "\", Mid(sReferateName, 2), sReferateName)
            If bUseNewReferate Then
                ' The path is upper-cased so the \PR\ segment matches regardless of case, which
                ' also makes the returned path upper case. The file is copied from its \PR\
                ' location only when no copy exists under \PRNEU\ yet, so later runs keep using
                ' the PRNEU file.
                If RARuntime.Instance.RAFileExist(Replace(UCase(readclient), "\PR\", "\PRNEU\")) = 0 Then
                    FileCopy(readclient, Replace(UCase(readclient), "\PR\", "\PRNEU\"))
                End If
                readclient = Replace(UCase(readclient), "\PR\", "\PRNEU\")
            End If
            Return readclient
        End Function

        ''' <summary>
        ''' Returns Nothing, not an empty dictionary, when the file is missing. Each pass reads 24
        ''' label bytes and 6 rate bytes. A rate that Double.TryParse rejects under the current
        ''' culture, including all blanks, becomes 0. A trailing partial record is still added: a
        ''' 65-byte file yields two full records, then 5 label bytes with an empty rate as key 3
        ''' with MwStVorschlag 0.
        ''' </summary>
        Public Shared Function GetReferatArten() As ReferatArten
            Dim referateResult As New ReferatArten()
            Dim readclient As String = GetPathForFileWithData()
            If RARuntime.Instance.RAFileExist(readclient) = 0 Then
                MsgBox("Datei: " & readclient & " ist nicht vorhanden.", MsgBoxStyle.Information, "Information")
                Return Nothing
            End If
            Using filestream As New FileStream(readclient, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                Using binaryreader As New BinaryReader(filestream)
                    If binaryreader.BaseStream.CanRead Then
                        Dim referateArtenKey As Int32 = 1
                        While binaryreader.BaseStream.Position <> filestream.Length
                            Dim KontobezeichnungFileString As String = m_EncodingForFile.GetString(binaryreader.ReadBytes(24)).Trim
                            Dim MwStVorschlag As Double
                            If Double.TryParse(m_EncodingForFile.GetString(binaryreader.ReadBytes(6)).Trim, MwStVorschlag) Then
                                referateResult.Add(referateArtenKey, New ReferatArt() _
                                     With {
                                         .Nummer = referateArtenKey,
                                         .Kontobezeichnung = KontobezeichnungFileString,
                                         .MwStVorschlag = MwStVorschlag
                                         })
                            Else
                                referateResult.Add(referateArtenKey, New ReferatArt() _
                                     With {
                                         .Nummer = referateArtenKey,
                                         .Kontobezeichnung = KontobezeichnungFileString,
                                         .MwStVorschlag = 0
                                         })
                            End If
                            referateArtenKey += 1
                        End While
                    End If
                End Using
            End Using
            Return referateResult
        End Function

        ''' <summary>
        ''' Overwrites the file with one 30-byte record per dictionary value, in enumeration order.
        ''' Keys are not stored, so a reload numbers the records 1, 2, 3 in that order. Any
        ''' exception returns False: a label over 24 characters, or rate text over 6, gives Space a
        ''' negative count.
        ''' </summary>
        Public Shared Function SetReferatArten(referate As ReferatArten) As Boolean
            Dim PathForFile As String = GetPathForFileWithData()
            Try
                ' FileMode.Create truncates an existing file before anything is written.
                Using filestream As New FileStream(PathForFile, FileMode.Create)
                    Using binaryWriter As New BinaryWriter(filestream, m_EncodingForFile)
                        If binaryWriter.BaseStream.CanWrite Then
                            For Each referateArt As ReferatArt In referate.Values
                                Dim toWrite As String = referateArt.Kontobezeichnung & Space(24 - referateArt.Kontobezeichnung.Length)
                                binaryWriter.Write(toWrite.ToCharArray, 0, 24)
                                ' A rate of 0 is written as six blanks, which GetReferatArten
                                ' reads back as 0.
                                If referateArt.MwStVorschlag = 0 Then
                                    binaryWriter.Write(Space(6).ToCharArray, 0, 6)
                                Else
                                    ' The rate is written left-aligned using the current culture's
                                    ' ToString. For example, 19 becomes "19" plus four blanks, and
                                    ' 7.5 under a German culture becomes "7,5" plus three blanks.
                                    Dim toWriteMwSt As String = referateArt.MwStVorschlag.ToString & Space(6 - referateArt.MwStVorschlag.ToString.Length)
                                    binaryWriter.Write(toWriteMwSt.ToString.ToCharArray, 0, 6)
                                End If
                            Next
                        End If
                    End Using
                End Using
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
    End Class
End Namespace
