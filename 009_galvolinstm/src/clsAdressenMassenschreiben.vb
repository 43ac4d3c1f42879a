' Converts address data from the SQL databases into flat files under the target path. It writes
' name index files to nam and address bucket files to adr, pipe-separated history, contact and
' bank files to adr\his, adr\ansp and adr\bank, and AdrRel and Akte rows to an AdrrelDS opened on
' adr\AdrRel.mdb. The constructor fixes the target path and pool code that every method reads.
' AdressenIndexdateienSchreiben and ErstelleNamensListenFile build name indexes, while
' ExportiereAlleAdresseSQLtoFile writes the address buckets, then calls the history, contact and
' bank exports and, depending on the conversion state, the AdrRel copy. The address, history,
' contact and bank outputs are each split into 100 files keyed by the last two digits of the
' address number, and progress is reported through events.
Imports ADODB
Imports System.Text
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Data
Imports System.Data.Common
Imports galvolin.common.xptrace
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.common.database

Public Class clsAdressenMassenschreiben

#Region "Properties"
    ''' <summary>
    ''' Target root with trailing backslashes removed by the constructor. Index files go to
    ''' &lt;root&gt;\&lt;pool&gt;\nam when a pool code is set, or to &lt;root&gt;\nam otherwise.
    ''' Address, history, contact and bank files always go under &lt;root&gt;\adr.
    ''' </summary>
    Private m_zielpath As String = ""
    ''' <summary>
    ''' Pool code handed to every clsListen and AdrrelDS as the data source selector. When it is
    ''' empty, no pool folder is added to the name index path and the contact subquery is a plain
    ''' lookup in one table.
    ''' </summary>
    Private m_quellPoolKuerzel As String = ""

    ''' <summary>
    ''' One-character string holding the NUL character (byte 0 in code page 850).
    ''' AdressenIndexdateienSchreiben removes it from each name before deriving the index file name.
    ''' </summary>
    Private _ASCII_000 As String = Encoding.GetEncoding(850).GetString(New Byte() {0})
    ''' <summary>
    ''' Tracer for this class. Each trace call checks it for Nothing and checks RADebugFlag first,
    ''' so nothing is logged unless debugging is switched on.
    ''' </summary>
    Private _XPTrace As XPTrace = Nothing
#End Region

#Region "Events"
    ''' <summary>
    ''' AdressenIndexdateienSchreiben raises Started, then Progress2 for each address and each final
    ''' flush, then Completed. ErstelleNamensListenFile and ExportiereAlleAdresseSQLtoFile raise
    ''' StarteProgress, then Progress every 100 rows, then BeendeProgress.
    ''' </summary>
    Event sendeInfo(ByVal sinfo As String)
    Event StarteProgress(ByVal sinfo As String, ByVal Gesamt As Integer)
    Event Progress(ByVal Anzahl As Integer)
    Event BeendeProgress()
    Event Completed()
    Event Progress2(ByVal Counter As Integer, ByVal Text As String)
    Event Started(ByVal Count As Integer)
#End Region

    ''' <summary>
    ''' Trims trailing backslashes, so "D:\Ziel\\" becomes "D:\Ziel" and the later Path.Combine
    ''' calls and "\adr" concatenations yield a single separator. A Nothing zielpath throws here.
    ''' </summary>
    Public Sub New(ByVal zielpath As String, ByVal quellpoolKuerzel As String)
        m_zielpath = zielpath.TrimEnd("\"c)
        m_quellPoolKuerzel = quellpoolKuerzel
        _XPTrace = New XPTrace("stm.AdMS", XPtraceAssemblyDebug.Stammdaten)
        If _XPTrace.RADebugFlag Then _XPTrace.Monitor("New", "Out")
    End Sub

    ''' <summary>
    ''' Rebuilds the name index files in &lt;target&gt;[\&lt;pool&gt;]\nam. It clears the folder,
    ''' loads all addresses (court-location and representative addresses included) through
    ''' clsListen, and files each packed name line under a file name derived from the name. Lines
    ''' are written in batches of 100 through AppendIndexFile. The work runs only when
    ''' RAbWelcherKonvertierungsStand(Indexfiles) is True; otherwise the method just returns True.
    ''' </summary>
    Public Function AdressenIndexdateienSchreiben() As Boolean

        Dim boolErfolgreichAbgeschlossen As Boolean = True

        If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Indexfiles) Then
            Dim Buchstabe As String
            Dim RATraceFuncName As String = "AdressenIndexdateienSchreiben"
            If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "In")
            Dim quellpfad As String = m_zielpath
            If Not String.IsNullOrEmpty(m_quellPoolKuerzel) Then
                quellpfad = Path.Combine(quellpfad, m_quellPoolKuerzel)
            End If
            Dim strPath As String = Path.Combine(quellpfad, "nam")

            ' All files are deleted with a wildcard Kill, and a failure is only traced. Because
            ' AppendIndexFile appends, any file left behind would keep its old lines ahead of the
            ' new ones.
            If Directory.GetFiles(strPath, "*.*").Length > 0 Then
                Try
                    FileSystem.Kill(Path.Combine(strPath, "*.*"))
                Catch ex As Exception
                    If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Error", "Dateien löschen", strPath, ex.Message)
                Finally
                    If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Dateien löschen", strPath, "Code ausgeführt")
                End Try
            End If

            If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Adressen lesen")
            Dim lAdrCount As Integer = 0

            ' The packe_nam calls on this instance produce the index lines. Its data path is the
            ' same source folder whose nam subfolder strPath names.
            Dim Adr As New AdressenClass
            Adr.bKonvertierungSQLToFile = True
            Adr.bLesenSQLAdressenAbschalten = True
            Adr.AdressDLL_NeuerDatenPath = quellpfad

            Dim Filter As New clsListenFilter
            'sämtliche Adressen inkl. regionaler Post, Gerichtsorte und Vertreterorte
            Filter.Gerichtsorteadressen = clsListenFilter.eOhneMitNur.Mit
            Filter.Vertreter = clsListenFilter.eOhneMitNur.Mit

            Dim lstIndexFileInfo As New List(Of CIndexFileInfo)
            Dim lstAdressen As New List(Of Adresse)

            Dim Liste As New clsListen

            'Namenslisten erzeugen
            Liste.alternativesPoolKuerzel = m_quellPoolKuerzel
            Liste.Filter = Filter
            Liste.View.eViewType = clsListenView.eViewTypes.AlleAdressdaten

            'Filter anwenden
            Liste.FillAdressliste(lstAdressen)

            ' The progress total is padded by 50 for the flush writes after the loop. For example,
            ' 1000 addresses give a total of 1050; with 30 non-empty files the counter ends at
            ' 1030, so the final Progress2 below jumps to 1050.
            Dim lAdrAnzahl As Integer = lstAdressen.Count + 50

            If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Adressen lesen", "Code ausgeführt")

            If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Adressen verarbeiten")

            RaiseEvent Started(lAdrAnzahl.ToString)

            For Each adrdata As Adresse In lstAdressen
                If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "AdressNr", adrdata.Nr)
                lAdrCount += 1

                ' Adr1 falls back to the first address line when it is empty. The other two
                ' address loops apply the same fallback.
                If adrdata.sErsteAdressZeile.Length > 0 And adrdata.Adr1.Length = 0 Then
                    adrdata.Adr1 = adrdata.sErsteAdressZeile
                End If
                adrdata.Nam = adrdata.Nam.Replace(_ASCII_000, String.Empty)

                ' All the court and office prefix checks below compare against this lower-cased
                ' result. That is why the literals are lower case and the first Gutachterausschuß
                ' spelling is lowered at run time.
                Dim strNamensZusatz As String = namenszusatz(adrdata.Nam, String.Empty, 0).ToLower()

                Buchstabe = String.Empty
                ' Courts and offices get fixed file names instead of one from DateinameFürNam. A
                ' name starting with "Amtsgericht" goes to aaa, "Landgericht" to ll, "Finanzamt"
                ' to ff, and each of the three Gutachterausschuss spellings to gg.
                If strNamensZusatz.StartsWith("amtsgericht") Then
                    Buchstabe = "aaa"
                ElseIf strNamensZusatz.StartsWith("landgericht") Then
                    Buchstabe = "ll"
                ElseIf strNamensZusatz.StartsWith("finanzamt") Then
                    Buchstabe = "ff"
                ElseIf strNamensZusatz.StartsWith("Gutachterausschuß f. Grundstückswerte".ToLower()) _
                    OrElse strNamensZusatz.StartsWith("gutachterausschuss f. grundstückswerte") _
                    OrElse strNamensZusatz.StartsWith("gutachterausschuss für grundstückswerte") Then
                    Buchstabe = "gg"
                Else
                    ' Every other name gets its file name from DateinameFürNam, lower-cased. An
                    ' empty result means the address is not indexed, but it still counts toward
                    ' progress.
                    Buchstabe = DateinameFürNam(strNamensZusatz, strNamensZusatz).ToLower()
                End If

                If Buchstabe.Length > 0 Then

                    Dim Folge As String = String.Empty
                    Dim blnAdd As Boolean

                    ' The line left in Folge by packe_nam is what gets buffered for the chosen
                    ' file and, when the name mentions Oberlandesgericht, for file o as well.
                    Adr.packe_nam(adrdata, Folge)

                    ' Each file name has one buffer object in lstIndexFileInfo, holding the
                    ' pending lines and their count. A new buffer joins the list only after its
                    ' first line is stored.
                    Dim objIndexFileInfo As CIndexFileInfo = lstIndexFileInfo.Find(Function(x As CIndexFileInfo) x.FileName = Buchstabe)

                    If objIndexFileInfo Is Nothing Then
                        blnAdd = True
                        objIndexFileInfo = New CIndexFileInfo
                        objIndexFileInfo.FileName = Buchstabe
                        objIndexFileInfo.Max = 100
                    Else
                        blnAdd = False
                    End If

                    ' When 100 lines are pending, they are appended to the file and the buffer
                    ' restarts, so the 101st line triggers the first write. For example, 250 lines
                    ' for one file give writes of 100 and 100 in this loop and 50 in the flush
                    ' loop after it.
                    If objIndexFileInfo.Counter = objIndexFileInfo.Max Then
                        AppendIndexFile(Path.Combine(strPath, objIndexFileInfo.FileName), objIndexFileInfo.FileContent.ToString)
                        objIndexFileInfo.Counter = 0
                        objIndexFileInfo.FileContent.Clear()
                    End If

                    objIndexFileInfo.FileContent.AppendLine(Folge)
                    objIndexFileInfo.Counter += 1

                    If blnAdd Then
                        lstIndexFileInfo.Add(objIndexFileInfo)
                    End If

                    ' Names containing Oberlandesgericht are also listed in file o, with the same
                    ' line and the same batching. This search is case-sensitive and runs on the
                    ' full name, not on the lower-cased prefix used above.
                    If adrdata.Nam.IndexOf("Oberlandesgericht") > 0 Then
                        Buchstabe = "o"
                        objIndexFileInfo = lstIndexFileInfo.Find(Function(x As CIndexFileInfo) x.FileName = Buchstabe)

                        If objIndexFileInfo Is Nothing Then
                            blnAdd = True
                            objIndexFileInfo = New CIndexFileInfo
                            objIndexFileInfo.FileName = Buchstabe
                            objIndexFileInfo.Max = 100
                        Else
                            blnAdd = False
                        End If

                        If objIndexFileInfo.Counter = objIndexFileInfo.Max Then
                            AppendIndexFile(Path.Combine(strPath, objIndexFileInfo.FileName), objIndexFileInfo.FileContent.ToString)
                            objIndexFileInfo.Counter = 0
                            objIndexFileInfo.FileContent.Clear()
                        End If

                        objIndexFileInfo.FileContent.AppendLine(Folge)
                        objIndexFileInfo.Counter += 1

                        If blnAdd Then
                            lstIndexFileInfo.Add(objIndexFileInfo)
                        End If
                    End If

                End If

                ' Progress2 reports the running count and the address number as text.
                RaiseEvent Progress2(lAdrCount, adrdata.Nr)

            Next

            ' Writes what is left in each buffer. Every non-empty buffer adds one step to the
            ' count, which the padding of 50 in lAdrAnzahl covers for up to 50 files.
            For Each objIndexFile As CIndexFileInfo In lstIndexFileInfo
                If objIndexFile.Counter > 0 Then
                    lAdrCount += 1
                    AppendIndexFile(Path.Combine(strPath, objIndexFile.FileName), objIndexFile.FileContent.ToString)
                    RaiseEvent Progress2(lAdrCount, objIndexFile.FileName)
                End If
            Next

            If lAdrCount < lAdrAnzahl Then
                RaiseEvent Progress2(lAdrAnzahl, String.Empty)
            End If

            RaiseEvent Completed()

            If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Adressen verarbeiten", lAdrCount.ToString, "Code ausgeführt")
            If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Out")

        End If

        Return boolErfolgreichAbgeschlossen

    End Function
    ''' <summary>
    ''' Writes the name list files. It reads every address number from tblAdressen, loads each
    ''' address through the prepared clsListen, and passes it to schreibe_nam_datei with both
    ''' fast-write flags set. The method returns True at once when
    ''' RAbWelcherKonvertierungsStand(Indexfiles) is False. If CreateReport fails, nothing is
    ''' written, but BeendeProgress is still raised.
    ''' </summary>
    Public Function ErstelleNamensListenFile() As Boolean

        If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Indexfiles) Then Return True

        Dim xptrace As New XPTrace("bu.stm", XPtraceAssemblyDebug.Stammdaten)

        Dim Adr As New AdressenClass
        ' Create Namen-File für Schnellbedienfuenster
        Adr.AdressDLL_NeuerDatenPath = m_zielpath
        Adr.bLesenSQLAdressenAbschalten = True
        Adr.bKonvertierungSQLToFile = True

        Dim Filter As New clsListenFilter
        Filter.Gerichtsorteadressen = clsListenFilter.eOhneMitNur.Mit
        Filter.Vertreter = clsListenFilter.eOhneMitNur.Mit

        Dim Liste As New clsListen
        'Namenslisten erzeugen
        Liste.alternativesPoolKuerzel = m_quellPoolKuerzel
        Liste.Filter = Filter
        Liste.View.eViewType = clsListenView.eViewTypes.AlleAdressdaten

        'Filter anwenden
        If Liste.CreateReport(False) Then


            RaiseEvent StarteProgress("Schreibe Namenslisten", Liste.Count)

            'Create Namenslisten
            Dim SQLString As String = "SELECT tblAdressen.iAdressNummer from tblAdressen"

            Dim DS As New AdrrelDS("selvolio", m_quellPoolKuerzel, False, True, True)

            Dim DBReader As DbDataReader = DS.Fill_Data(SQLString)

            ' Path example: target "C:\Ziel" with an empty pool code gives "C:\Ziel\" & "" &
            ' "\nam\" = "C:\Ziel\\nam\", and the Replace collapses that to "C:\Ziel\nam\". With
            ' pool P the result is "C:\Ziel\P\nam\".
            Adr.AdressDLL_sNamenslistenPath = (RARuntime.Instance.RAAddBackSlash(m_zielpath) & m_quellPoolKuerzel & "\nam\").Replace("\\", "\")

            Try
                ' Clears the folder before writing. Any error from the delete is ignored.
                FileSystem.Kill(Adr.AdressDLL_sNamenslistenPath & "*.*")
            Catch ex As Exception

            End Try

            Dim Counter As Integer
            If DBReader.HasRows Then
                Do While DBReader.Read

                    ' Rows whose address number is zero or less are skipped, but they still count
                    ' toward progress.
                    If Val(DBReader("iAdressnummer")) > 0 Then
                        Dim adrdata As New Adresse
                        Dim sAdrnr As String = DBReader("iAdressnummer").ToString
                        adrdata = Liste.FillAdressliste(CInt(sAdrnr))

                        If adrdata.sErsteAdressZeile.Length > 0 And adrdata.Adr1.Length = 0 Then adrdata.Adr1 = adrdata.sErsteAdressZeile

                        If xptrace.RADebugFlag Then xptrace.Monitor("ErstelleNamensListenFile", "AdrNr:" & sAdrnr)
                        Adr.AdressDLL_bNamenslistenSchnellschreiben = True
                        Adr.AdressDLL_Schreibe_NamDatei_Schnell = True
                        Adr.schreibe_nam_datei(adrdata, False)
                    End If
                    ' Progress fires before the increment, so the first event reports 0 and later
                    ' ones report 100, 200 and so on.
                    If Counter Mod 100 = 0 Then RaiseEvent Progress(Counter)
                    Counter += 1
                Loop
            End If
        End If

        RaiseEvent BeendeProgress()

        Return True
    End Function

    ''' <summary>
    ''' Writes every address outside 89001 to 200000 into bucket files adr\00a to adr\99a, writes
    ''' its name list entry, and registers it in AdrRel while that conversion state is not yet
    ''' reached. It then runs the history, contact and bank exports. Unless the Aktentypen state is
    ''' reached, it also prepares the RAAdrRel database and copies the AdrRel and Akte rows. Returns
    ''' False only when creating the database logins fails.
    ''' </summary>
    Public Function ExportiereAlleAdresseSQLtoFile() As Boolean
        'tblAdressen
        Dim Counter As Integer
        Dim Adr As New AdressenClass
        Adr.AdressDLL_NeuerDatenPath = m_zielpath
        Adr.bLesenSQLAdressenAbschalten = True
        Adr.bKonvertierungSQLToFile = True

        Dim Filter As New clsListenFilter
        Filter.Vertreter = clsListenFilter.eOhneMitNur.Mit

        Dim Liste As New clsListen
        'Namenslisten erzeugen
        Liste.alternativesPoolKuerzel = m_quellPoolKuerzel
        Liste.Filter = Filter
        Liste.View.eViewType = clsListenView.eViewTypes.AlleAdressdaten

        Dim Adressenliste As New List(Of cDaten)
        ' Insert_NewAdr is called on this AdrInAkte, opened on <target>\adr, for each address, but
        ' only while RAbWelcherKonvertierungsStand(AdrRel) is False.
        Dim AdrRel As New AdrInAkte(m_zielpath & "\adr", True)

        'Filter anwenden
        If Liste.CreateReport(False) Then

            RaiseEvent StarteProgress("Schreibe Adressen", Liste.Count)

            ' Address numbers from 89001 to 200000 are left out of this export.
            Dim SQLString As String = "SELECT tblAdressen.iAdressNummer from tblAdressen where iadressnummer<=89000 or iadressnummer>200000"

            Dim DS As New AdrrelDS("selvolio", m_quellPoolKuerzel, False, True, True)
            Dim DBReader As DbDataReader = DS.Fill_Data(SQLString)

            Dim AdrNeu As New AdressenClass

            ' Pre-creates all 100 buckets so any two-digit suffix can be used directly as an
            ' index.
            For i As Integer = 0 To 99
                Adressenliste.Add(New cDaten(""))
            Next

            If DBReader.HasRows Then
                Do While DBReader.Read

                    If Val(DBReader("iAdressnummer")) > 0 Then
                        Dim adrdata As New Adresse
                        Dim sAdrnr As String = DBReader("iAdressnummer").ToString
                        adrdata = Liste.FillAdressliste(CInt(sAdrnr))

                        If adrdata.sErsteAdressZeile.Length > 0 And adrdata.Adr1.Length = 0 Then adrdata.Adr1 = adrdata.sErsteAdressZeile

                        ' The bucket comes from the last two digits of the number: address 12345
                        ' goes to bucket 45 and is written to adr\45a.
                        Dim SubDir As Integer = CInt(sAdrnr.RASubString(sAdrnr.Length - 2, 2))
                        Adressenliste(SubDir).cdatenbuilder.Append(AdrNeu.packe_adresse_neu(adrdata))

                        Adr.AdressDLL_bNamenslistenSchnellschreiben = True
                        Adr.schreibe_nam_datei(adrdata, False)

                        If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.AdrRel) Then
                            AdrRel.AdrRel_ohne_Close = True
                            AdrRel.Insert_NewAdr(CInt(sAdrnr))
                        End If
                    End If
                    If Counter Mod 100 = 0 Then RaiseEvent Progress(Counter)
                    Counter += 1
                Loop
            End If

        End If

        ' Only buckets that received data are written, each replacing its file whole and using
        ' Encoding.Default. This also runs when CreateReport failed; then every bucket is empty
        ' and no file is written.
        Dim sAdrPath As String = RARuntime.Instance.RAAddBackSlash(m_zielpath) & "adr\"
        For i As Integer = 0 To 99
            If Adressenliste(i).cdatenbuilder.ToString.Length > 0 Then
                FileIO.FileSystem.WriteAllText(sAdrPath & i.ToString("00") & "a", Adressenliste(i).cdatenbuilder.ToString, False, Encoding.Default)
            End If
        Next

        ' The history, contact and bank exports run whether or not CreateReport succeeded. Each
        ' reads its rows with its own query.
        ExportiereAdressHistorieSQLtoFile()
        ExportiereAnsprechpartnerSQLtoFile()
        ExportiereBankSQLtoFile()
        If Not RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.Aktentypen) Then

            Dim strPoolBez As String = ""
            ' Builds the suffix for the database name. When the pool path and data path differ
            ' (ignoring case), the pool path loses its trailing backslash, goes through
            ' RAStripPath and gets a "_" prefix. Otherwise the name stays plain RAAdrRel.
            If Not RARuntime.Instance.RAPlatz.sPoolPath.ToLower = RARuntime.Instance.RAPlatz.sDatPath.ToLower Then
                strPoolBez = RARuntime.Instance.RAPlatz.sPoolPath
                If strPoolBez.EndsWith("\") Then strPoolBez = strPoolBez.RASubString(0, strPoolBez.Length - 1)
                strPoolBez = "_" & RARuntime.Instance.RAStripPath(strPoolBez)
            End If

            Dim o As New MSSQLFunktionen
            ' Only when the database does not exist yet is it created and filled from the
            ' RAAdrRel.SQL script below sNetRAPath. An existing database is used as it is.
            If Not o.DatabaseExists("RAAdrRel" & strPoolBez) Then
                o.CreateDatabase("RAAdrRel" & strPoolBez)
                Dim fi As New StreamReader(RAPLATZ.sNetRAPath & "\winexe\SQL_SCR\Adressen\RAAdrRel.SQL", Encoding.Default)
                Dim Sqlquery As New StringBuilder(fi.ReadToEnd())
                fi.Close()
                o.ExecuteScript("RAAdrRel" & strPoolBez, Sqlquery.ToString)
                If Not o.CreateDatabaseLogins("RAAdrRel" & strPoolBez) Then
                    Return False
                End If
            End If

            ' Passes the pool code as the source and the target path as the destination of the
            ' AdrRel and Akte copy.
            KonvertiereADRRelSQLtoFile(m_quellPoolKuerzel, m_zielpath)

        End If
        RaiseEvent BeendeProgress()

        Return True
    End Function


    ''' <summary>
    ''' Appends text to an index file in code page 1252, creating the file if needed. An
    ''' IOException, such as a file held open elsewhere, is retried up to 10 times with
    ''' RABSleep(100) between tries, so there are 11 attempts at most. Any other error, or an
    ''' IOException on the eleventh attempt, is traced, and the text is dropped without telling the
    ''' caller.
    ''' </summary>
    Private Sub AppendIndexFile(ByVal FileName As String, ByVal FileContent As String)
        Dim Counter As Integer

        Dim RATraceFuncName As String = "AppendIndexFile"
        ' Lower-cased copy used only for trace output; the write itself uses FileName as given.
        Dim path As String = FileName.ToLower

        If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "In", path)

        Do
            Try
                File.AppendAllText(FileName, FileContent, Encoding.GetEncoding(1252))
                Exit Do
            Catch ex As IO.IOException
                If Counter < 10 Then
                    Counter += 1
                    RARuntime.Instance.RABSleep(100)
                Else
                    If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Error", path, ex.Message)
                    Exit Do
                End If
            Catch ex As Exception
                If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Error", path, ex.Message)
                Exit Do
            End Try
        Loop

        If _XPTrace IsNot Nothing AndAlso _XPTrace.RADebugFlag Then _XPTrace.Monitor(RATraceFuncName, "Out")

    End Sub
    ''' <summary>
    ''' Copies the AdrRel and Akte tables from the SQL source for the given pool code into the
    ''' AdrrelDS opened on adr\AdrRel.mdb under zielpfad. AdrRel rows are inserted as plain SQL
    ''' text. Akte rows use a parameterized command whose last two column names depend on whether
    ''' the target reports itself as Access or SQL. A failing Akte insert throws out of the method;
    ''' otherwise True is returned.
    ''' </summary>
    Private Function KonvertiereADRRelSQLtoFile(ByVal quellpfad As String, ByVal zielpfad As String) As Boolean
        Dim SQLAdrRel As New AdrrelDS(quellpfad, "", False, False, True)
        Dim AccessAdrRel As New AdrrelDS("adr\AdrRel.mdb", zielpfad, True, False, True)
        Using dbReader As DbDataReader = SQLAdrRel.Fill_Data("select * from AdrRel")
            If dbReader.HasRows Then
                Do While dbReader.Read
                    ' ID and AdrNr are put into the statement unquoted, as numeric literals.
                    Dim strSQL As String = "Insert into AdrRel (ID, AdrNr) Values(" & dbReader("ID").ToString & "," & dbReader("AdrNr").ToString & ")"
                    AccessAdrRel.Insert_Data(strSQL, False, False)
                Loop
            End If
        End Using
        Using dbReader = SQLAdrRel.Fill_Data("select * from Akte")
            If dbReader.HasRows Then
                Do While dbReader.Read
                    ' The target connection is opened for each row when it is closed, and closed
                    ' again after the insert, so each Akte row runs in its own open-close cycle.
                    If AccessAdrRel.DBConnection.State = ConnectionState.Closed Then AccessAdrRel.DBConnection.Open()
                    ' Konvertierungslevel picks the column pair: Access uses lAnsprechpartner and
                    ' lParentIDUB, every other kind uses yAnsprechpartner and iParentIDUB. The
                    ' VALUES list keeps the same placeholder names either way.
                    Dim KindOfDB As AdrrelDS.eKindofDB = AccessAdrRel.Konvertierungslevel
                    Dim strSQL As String = "Insert INTO Akte (AdrRelID,AktenNr,Aktenkurz,AktenLang,Kennzeichen,Sachbearbeiter,Referat,[Position],Art,Notarakte,Kürzel,Beteiligtenart,dtAnlagedatum,lAktentyp,sBemerkung,lAktenjahr,lAktennummer, lUnterakte,"
                    If KindOfDB = AdrrelDS.eKindofDB.eAccess Then
                        strSQL &= "lAnsprechpartner,lParentIDUB"
                    Else
                        strSQL &= "yAnsprechpartner,iParentIDUB"
                    End If
                    strSQL &= ")"
                    strSQL &= "VALUES(@AdrRelID,@AktenNr,@Aktenkurz,@AktenLang,@Kennzeichen,@Sachbearbeiter,@Referat,@Position,@Art,@Notarakte,@Kürzel,@Beteiligtenart,@dtAnlagedatum,@lAktentyp,@sBemerkung,@lAktenjahr,@lAktennummer,@lUnterakte,@lAnsprechpartner,@lParentIDUB)"
                    Dim CMDcheck As DbCommand
                    CMDcheck = AccessAdrRel.CmdCommand
                    CMDcheck.CommandText = strSQL
                    CMDcheck.CommandType = CommandType.Text
                    ' Clearing makes sure the command carries only this row's parameters before
                    ' they are added again.
                    CMDcheck.Parameters.Clear()

                    ' Parameters are added in the same order as the VALUES placeholders. OleDb
                    ' binds by position, not by name, so for an Access target this order must
                    ' match the column list.
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@AdrRelID", DbType.Int32, 2, ParameterDirection.Input, "AdrRelID", DataRowVersion.Current, dbReader("AdrRelID").ToString)
                    ' Apostrophes are stripped from AktenNr, AktenLang and sBemerkung before they
                    ' are stored.
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@AktenNr", DbType.String, 255, ParameterDirection.Input, "AktenNr", DataRowVersion.Current, dbReader("AktenNr").ToString.Replace("'", ""))
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Aktenkurz", DbType.String, 255, ParameterDirection.Input, "Aktenkurz", DataRowVersion.Current, dbReader("Aktenkurz").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@AktenLang", DbType.String, 255, ParameterDirection.Input, "AktenLang", DataRowVersion.Current, dbReader("Aktenlang").ToString.ToString.Replace("'", ""))
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Kennzeichen", DbType.String, 255, ParameterDirection.Input, "Kennzeichen", DataRowVersion.Current, dbReader("kennzeichen").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Sachbearbeiter", DbType.String, 255, ParameterDirection.Input, "@Sachbearbeiter", DataRowVersion.Current, dbReader("sachbearbeiter").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Referat", DbType.String, 255, ParameterDirection.Input, "@Referat", DataRowVersion.Current, Format(dbReader("Referat").ToString, "00"))
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Position", DbType.Int32, 2, ParameterDirection.Input, "Position", DataRowVersion.Current, dbReader("Position").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Art", DbType.Boolean, 1, ParameterDirection.Input, "Art", DataRowVersion.Current, dbReader("Art").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Notarakte", DbType.Boolean, 1, ParameterDirection.Input, "Notarakte", DataRowVersion.Current, dbReader("NotarAkte").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Kürzel", DbType.String, 4, ParameterDirection.Input, "Kürzel", DataRowVersion.Current, dbReader("kürzel").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@Beteiligtenart", DbType.Int32, 2, ParameterDirection.Input, "Beteiligtenart", DataRowVersion.Current, dbReader("Beteiligtenart").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@dtAnlagedatum", DbType.Date, 9, ParameterDirection.Input, "dtAnlagedatum", DataRowVersion.Current, dbReader("dtAnlagedatum").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@lAktenTyp", DbType.Int32, 2, ParameterDirection.Input, "lAktenTyp", DataRowVersion.Current, dbReader("lAktenTyp").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@sBemerkung", DbType.String, 255, ParameterDirection.Input, "sBemerkung", DataRowVersion.Current, dbReader("sBemerkung").ToString.ToString.Replace("'", ""))
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@lAktenJahr", DbType.Int32, 2, ParameterDirection.Input, "lAktenJahr", DataRowVersion.Current, dbReader("lAktenJahr").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@lAktenNummer", DbType.Int32, 2, ParameterDirection.Input, "lAktenNummer", DataRowVersion.Current, dbReader("lAktennummer").ToString)
                    AddNewParameter(KindOfDB, CMDcheck.Parameters, "@lUnterakte", DbType.Int32, 2, ParameterDirection.Input, "lUnterakte", DataRowVersion.Current, dbReader("lUnterakte").ToString)
                    ' Both branches read yAnsprechpartner and iParentIDUB from the source; only
                    ' the source column name recorded on the parameter differs.
                    If KindOfDB = AdrrelDS.eKindofDB.eAccess Then
                        AddNewParameter(KindOfDB, CMDcheck.Parameters, "@lAnsprechpartner", DbType.Int32, 2, ParameterDirection.Input, "lAnsprechpartner", DataRowVersion.Current, dbReader("yAnsprechpartner").ToString)
                        AddNewParameter(KindOfDB, CMDcheck.Parameters, "@lParentIDUB", DbType.Int32, 2, ParameterDirection.Input, "lParentIDUB", DataRowVersion.Current, dbReader("iParentIDUB").ToString)
                    Else
                        If KindOfDB = AdrrelDS.eKindofDB.eSQL Then
                            AddNewParameter(KindOfDB, CMDcheck.Parameters, "@lAnsprechpartner", DbType.Int32, 2, ParameterDirection.Input, "yAnsprechpartner", DataRowVersion.Current, dbReader("yAnsprechpartner").ToString)
                            AddNewParameter(KindOfDB, CMDcheck.Parameters, "@lParentIDUB", DbType.Int32, 2, ParameterDirection.Input, "iParentIDUB", DataRowVersion.Current, dbReader("iParentIDUB").ToString)
                        End If
                    End If

                    CMDcheck.ExecuteNonQuery()
                    CMDcheck = Nothing
                    AccessAdrRel.closeConnection()
                Loop
            End If
        End Using

        Return True

    End Function
    ''' <summary>
    ''' Builds an OleDbParameter for an Access target and a SqlParameter for any other kind. Its
    ''' properties are set through late binding on Object, and it is added to the collection. Value
    ''' arrives as the reader's text and is left to the provider to convert to dbType when the
    ''' command runs. SourceColumn and SourceVersion only matter when a data adapter uses the
    ''' parameter.
    ''' </summary>
    Private Sub AddNewParameter(ByVal kindOfDb As AdrrelDS.eKindofDB, ByVal Parameters As DbParameterCollection, ByVal parameterName As String, dbType As DbType, size As Integer, direction As ParameterDirection, sourceColumn As String, SourceVersion As DataRowVersion, Optional Value As Object = Nothing)
        Dim param As Object
        If kindOfDb = AdrrelDS.eKindofDB.eAccess Then
            param = New OleDb.OleDbParameter
        Else
            param = New SqlClient.SqlParameter
        End If
        param.ParameterName = parameterName
        param.DbType = dbType
        param.Size = size
        param.Direction = direction
        param.SourceColumn = sourceColumn
        param.SourceVersion = SourceVersion
        param.SourceColumnNullMapping = False
        param.Value = Value

        Parameters.Add(param)

    End Sub

    ''' <summary>
    ''' Writes the address history into adr\his\his00.txt to his99.txt under the target path, one
    ''' file per last-two-digit bucket. Each file starts with a three-line header of column names,
    ''' type codes and lengths, and all 100 files are rewritten, including those holding only the
    ''' header.
    ''' </summary>
    Public Function ExportiereAdressHistorieSQLtoFile() As Boolean

        Dim strSQL As String
        strSQL = "SELECT tblAdressen.iAdressNummer, tblAdressenHistorie.* FROM dbo.tblAdressen INNER JOIN"
        strSQL = strSQL & " tblAdressenHistorie ON dbo.tblAdressen.GUIDAdresse = dbo.tblAdressenHistorie.GUIDAdresse"

        Dim Datenclass As New AdrrelDS("selvolio", m_quellPoolKuerzel, False, True, True)
        Dim dbReader As DbDataReader = Datenclass.Fill_Data(strSQL)

        Dim adressHistorieListe As List(Of String) = New List(Of String)

        'Fill the list with 100 Files
        Dim FileContent As String = "sAdressnummer|sStrasse|sLKZ|sPLZ|sOrt|sPostfachNr|sPostfachPLZ|sPostfachOrt|sBemerkung|dtDatum|sDiktatzeichen" & vbNewLine
        ' The second and third header lines give each column's type code and length, in the same
        ' order as the names; for example, dtDatum has 7 and 8.
        FileContent += "200|200|200|200|200|200|200|200|200|7|200" & vbNewLine
        FileContent += "7|50|10|10|50|12|10|50|255|8|10" & vbNewLine
        For i As Integer = 0 To 99
            adressHistorieListe.Add(FileContent)
        Next


        'now start append the File s
        If dbReader.HasRows Then
            Do While dbReader.Read
                Dim sTemp As String
                Dim lAdrNr As String
                Dim SubDir As Integer
                lAdrNr = dbReader("iadressnummer").ToString
                ' The last two digits become the bucket index: number 4711 gives "11" and bucket
                ' 11.
                SubDir = lAdrNr.RASubString(lAdrNr.Length - 2, 2)
                sTemp = lAdrNr & "|" & dbReader("sStrasse").ToString & "|"
                ' Every text field except sStrasse goes through ErsetzeSchreiben. The change date
                ' is written with ToString, and so in the current culture's format.
                sTemp = sTemp & clsAdressHistorie_Neu.ErsetzeSchreiben(dbReader("sLänderkennzeichen").ToString) & "|"
                sTemp = sTemp & clsAdressHistorie_Neu.ErsetzeSchreiben(dbReader("sPLZ").ToString) & "|"
                sTemp = sTemp & clsAdressHistorie_Neu.ErsetzeSchreiben(dbReader("sOrt").ToString) & "|"
                sTemp = sTemp & clsAdressHistorie_Neu.ErsetzeSchreiben(dbReader("sPostfachNummer").ToString) & "|"
                sTemp = sTemp & clsAdressHistorie_Neu.ErsetzeSchreiben(dbReader("sPostfachPLZ").ToString) & "|"
                sTemp = sTemp & clsAdressHistorie_Neu.ErsetzeSchreiben(dbReader("sPostfachOrt").ToString) & "|"
                sTemp = sTemp & clsAdressHistorie_Neu.ErsetzeSchreiben(dbReader("sBemerkung").ToString) & "|"
                sTemp = sTemp & dbReader("dtÄnderung").ToString & "|"
                sTemp = sTemp & clsAdressHistorie_Neu.ErsetzeSchreiben(dbReader("sDiktatzeichen").ToString) & vbNewLine

                adressHistorieListe(SubDir) = adressHistorieListe(SubDir) & sTemp

            Loop
        End If

        ' The his folder is created if missing. File names repeat the his prefix, for example
        ' adr\his\his07.txt.
        Dim sPath As String = RARuntime.Instance.RAAddBackSlash(m_zielpath) & "adr\his"
        If Directory.Exists(sPath) = False Then
            Directory.CreateDirectory(sPath)
        End If

        For i As Integer = 0 To 99
            FileIO.FileSystem.WriteAllText(sPath & "\his" & i.ToString("00") & ".txt", adressHistorieListe.Item(i), False, Encoding.Default)
        Next


    End Function

    ''' <summary>
    ''' Writes the contact persons into adr\ansp\00.txt to 99.txt, by the last two digits of the
    ''' owning address number. Each row is also handed to
    ''' AdressenClass.IndexdateiAnsprechpartnerSchreibenSQLToFile. A contact linked to another
    ''' address through GUIDAdresseAP is written as a short row carrying that address number instead
    ''' of its own fields.
    ''' </summary>
    Public Function ExportiereAnsprechpartnerSQLtoFile() As Boolean

        Dim strSQL As String

        ' Scalar subquery for each row that resolves GUIDAdresseAP to an address number. With
        ' a pool code, numbers 89001 to 199999 come from SELVOLIO.dbo.tblAdressen and all other
        ' numbers from the pool's own table. TOP 1 keeps it to a single value, and an unlinked
        ' contact gets NULL, which reads back as an empty string.
        Dim strAdrNrFromGuidAdresseAP As String = "SELECT TOP 1 iAdressNummer FROM "
        If m_quellPoolKuerzel.Length > 0 Then strAdrNrFromGuidAdresseAP &= "(SELECT iAdressNummer FROM "
        strAdrNrFromGuidAdresseAP &= "tblAdressen WHERE tblAdressenAnsprechpartner.GUIDAdresseAP = tblAdressen.GUIDAdresse"
        If m_quellPoolKuerzel.Length > 0 Then strAdrNrFromGuidAdresseAP &= " AND (iAdressNummer < 89001 OR iAdressNummer > 199999) UNION SELECT iAdressNummer FROM SELVOLIO.dbo.tblAdressen WHERE tblAdressenAnsprechpartner.GUIDAdresseAP = SELVOLIO.dbo.tblAdressen.GUIDAdresse AND iAdressNummer > 89000 AND iAdressNummer < 200000) AS T1"


        strSQL = "SELECT tblAdressen.iadressnummer,tblAdressen.sVorname as Vorname,tblAdressen.sNachname as Nachname,tblAdressen.sAdelsprädikat as Adel,tblAdressen.sTitel as Titel,"
        strSQL &= "tblAdressen.sPLZ as PLZ, tblAdressen.sOrt as Ort,tblAdressen.sStraße as Straße,tblAdressen.sAdresskennzeichen as Kennzeichen,"
        strSQL &= " tblAdressenAnsprechpartner.*,"
        strSQL &= " (" & strAdrNrFromGuidAdresseAP & ") AS AdrNrFromGuidAdresseAP"
        ' Sorting by address number and iSort keeps each address's contacts together, in their
        ' sort order, within a bucket file.
        strSQL &= " FROM tblAdressen INNER JOIN tblAdressenAnsprechpartner ON tblAdressen.GUIDAdresse = tblAdressenAnsprechpartner.GUIDAdresse ORDER BY iAdressNummer ASC, iSort ASC"

        Dim Datenclass As New AdrrelDS("selvolio", m_quellPoolKuerzel, False, True, True)
        Dim dbReader As DbDataReader = Datenclass.Fill_Data(strSQL)


        Dim ansprechpartnerListe As List(Of String) = New List(Of String)

        ' The fixed header is extended with the description's columns from
        ' lAnsprechpartnerAdressNr onward. They are read through ADO.NET or through an ADODB
        ' recordset, depending on G.IsNewDataAccessHandler. Empty strings leave the fixed header
        ' as it is.
        Dim headerString As Tuple(Of String, String, String)
        If G.IsNewDataAccessHandler Then
            headerString = Me.GetFileHeaderEntriesFromStartingFromColumnADONET("lAnsprechpartnerAdressNr")
        Else
            headerString = Me.GetFileHeaderEntriesFromStartingFromColumn("lAnsprechpartnerAdressNr")
        End If


        'Fill the list with 100 Files
        Dim FileContent As String = "lAdrNr|lAnsprechpartnerNr|sTitel|sAnrede|sVorname|sNachname|sAbteilung|sTelefon1|sTelefon2|sMobilTelefon|sFax|E_Mail|sBemerkung|sBriefanrede|sAdelspraedikat|dtGeburtstag|sRAEAdresse" & headerString.Item1 & vbNewLine
        FileContent = FileContent & "3|3|200|200|200|200|200|200|200|200|200|200|200|200|200|7|200" & headerString.Item2 & vbNewLine
        FileContent = FileContent & "4|4|50|30|100|100|100|30|30|30|30|255|255|255|50|8|32" & headerString.Item3 & vbNewLine

        For i As Integer = 0 To 99
            ansprechpartnerListe.Add(FileContent)
        Next


        'now start append the File s
        If dbReader.HasRows Then
            Do While dbReader.Read
                Dim sTemp As String
                Dim lAdrNr As String
                Dim SubDir As Integer
                lAdrNr = dbReader("iadressnummer").ToString
                SubDir = lAdrNr.RASubString(lAdrNr.Length - 2, 2)
                sTemp = lAdrNr & "|" & dbReader("iIDAnsprechpartner").ToString & "|"

                Dim strAdrNrFromGuidAdresseAPData As String = dbReader("AdrNrFromGuidAdresseAP").ToString
                ' Field count for a linked contact: after the address and contact numbers, 15
                ' separators leave sTitel through sRAEAdresse (fields 3 to 17) empty. The linked
                ' address number fills field 18, which stays empty for other contacts, and 3 more
                ' separators leave fields 19 to 21 empty, matching the 21 fields of the full row
                ' below.
                If Not String.IsNullOrWhiteSpace(strAdrNrFromGuidAdresseAPData) Then
                    ' Pool-Ansprechpartner
                    sTemp &= New String("|"c, 15)
                    sTemp &= strAdrNrFromGuidAdresseAPData
                    sTemp &= New String("|"c, 3)
                Else
                    sTemp = sTemp & dbReader("sTitel").ToString & "|"
                    sTemp = sTemp & dbReader("sAnrede").ToString & "|"
                    sTemp = sTemp & dbReader("sVorname").ToString & "|"
                    sTemp = sTemp & dbReader("sNachname").ToString & "|"
                    sTemp = sTemp & dbReader("sAbteilung").ToString & "|"
                    sTemp = sTemp & dbReader("sTelefon").ToString & "|"
                    sTemp = sTemp & dbReader("sTelefon2").ToString & "|"
                    sTemp = sTemp & dbReader("sMobiltelefon").ToString & "|"
                    sTemp = sTemp & dbReader("sTelefax").ToString & "|"
                    sTemp = sTemp & dbReader("sEMail").ToString & "|"
                    sTemp = sTemp & dbReader("sBemerkung").ToString & "|"
                    sTemp = sTemp & dbReader("sBriefanrede").ToString & "|"
                    sTemp = sTemp & dbReader("sAdelsprädikat").ToString & "|"
                    ' Birthdays with a year of 1899 or earlier are left as an empty field; later
                    ' ones use the current culture's short date format.
                    If CDate(dbReader("dtGeburtstag")).Year > 1899 Then sTemp = sTemp & CDate(dbReader("dtGeburtstag")).ToShortDateString
                    sTemp = sTemp & "|"
                    sTemp = sTemp & dbReader("sRAEAdresse").ToString & "|"
                    sTemp = sTemp & "|" 'gibts nicht mehr
                    sTemp = sTemp & dbReader("bEMailAnfragenAutorisierung").ToString & "|"
                    sTemp = sTemp & dbReader("beAID").ToString & "|"
                    sTemp = sTemp & dbReader("beAUser").ToString
                End If
                sTemp = sTemp & vbNewLine

                ansprechpartnerListe(SubDir) = ansprechpartnerListe(SubDir) & sTemp

                'Neu 25.10.21 Alle Ansprechpartner auch in adr\<Adrnr>\ansp speichern
                AdressenClass.IndexdateiAnsprechpartnerSchreibenSQLToFile(dbReader, m_zielpath)

            Loop
        End If

        'und speichern
        Dim sPath As String = Path.Combine(m_zielpath, "adr", "ansp")
        ' The folder is created with a lower-cased path. These files are written in code page
        ' 1252, whereas the address bucket and history files use Encoding.Default.
        If Directory.Exists(sPath) = False Then
            Directory.CreateDirectory(sPath.ToLower)
        End If

        For i As Integer = 0 To 99
            FileIO.FileSystem.WriteAllText(Path.Combine(sPath, i.ToString("00") & ".txt"), ansprechpartnerListe.Item(i), False, Encoding.GetEncoding(1252))
        Next

    End Function

    ''' <summary>
    ''' Reads the contact field description into an ADODB recordset. It returns three "|"-prefixed
    ''' strings holding the names, ADODB type codes and defined sizes of every field from columnName
    ''' to the end. If columnName is absent, SkipWhile yields nothing and all three strings are
    ''' empty. Any exception also returns empty strings, so the caller's header just gets no extra
    ''' columns.
    ''' </summary>
    Private Function GetFileHeaderEntriesFromStartingFromColumn(ByVal columnName As String) As Tuple(Of String, String, String)
        Try
            Dim AnspRecset As New Recordset
            AnsprechpartnerBeschreibung(AnspRecset)

            ' Linq Ausdruck generieren
            Dim isOpLE As IEnumerable(Of ADODB.Field) =
                AnspRecset.Fields.OfType(Of ADODB.Field)().SkipWhile(Function(f) f.Name <> columnName)

            Dim separator As String = "|"

            Dim fieldNames As String = String.Join(separator, isOpLE.Select(Function(x) x.Name))
            ' The leading separator lets each result be appended directly after the last fixed
            ' header column.
            If Not String.IsNullOrEmpty(fieldNames) Then fieldNames = separator & fieldNames

            Dim fieldDataTypes As String = String.Join(separator, isOpLE.Select(Function(x) CInt(x.Type)))
            If Not String.IsNullOrEmpty(fieldDataTypes) Then fieldDataTypes = separator & fieldDataTypes

            Dim fieldLength As String = String.Join(separator, isOpLE.Select(Function(x) x.DefinedSize))
            If Not String.IsNullOrEmpty(fieldLength) Then fieldLength = separator & fieldLength

            Return Tuple.Create(fieldNames, fieldDataTypes, fieldLength)
        Catch ex As Exception
            Return Tuple.Create(String.Empty, String.Empty, String.Empty)
        End Try
    End Function
    ''' <summary>
    ''' ADO.NET variant with the same result, built from a DataTable. Type codes come from
    ''' ParseDataType and sizes from each column's Size extended property, which gives an empty
    ''' entry when that property is not set.
    ''' </summary>
    Private Function GetFileHeaderEntriesFromStartingFromColumnADONET(ByVal columnName As String) As Tuple(Of String, String, String)
        Try
            Dim ansprechpartnerDataTable As New DataTable
            AnsprechpartnerBeschreibung(ansprechpartnerDataTable)

            ' Linq Ausdruck generieren
            Dim query As IEnumerable(Of DataColumn) =
                ansprechpartnerDataTable.Columns.OfType(Of DataColumn)().SkipWhile(Function(f) f.ColumnName <> columnName)

            Dim separator As String = "|"

            Dim fieldNames As String = String.Join(separator, query.Select(Function(x) x.ColumnName))
            If Not String.IsNullOrEmpty(fieldNames) Then fieldNames = separator & fieldNames

            Dim fieldDataTypes As String = String.Join(separator, query.Select(Function(x) ParseDataType(x)))
            If Not String.IsNullOrEmpty(fieldDataTypes) Then fieldDataTypes = separator & fieldDataTypes

            Dim fieldLength As String = String.Join(separator, query.Select(Function(x) x.ExtendedProperties("Size")))
            If Not String.IsNullOrEmpty(fieldLength) Then fieldLength = separator & fieldLength

            Return Tuple.Create(fieldNames, fieldDataTypes, fieldLength)
        Catch ex As Exception
            Return Tuple.Create(String.Empty, String.Empty, String.Empty)
        End Try
    End Function

    ''' <summary>
    ''' Maps a column's .NET type to the code used in the file headers. Every integer and
    ''' floating-point type gives 3, Boolean gives 11, DateTime 7, String 200 and anything else 0; a
    ''' Decimal column, for example, yields 3. These values equal ADODB's adInteger, adBoolean,
    ''' adDate and adVarChar codes used by the ADODB variant.
    ''' </summary>
    Private Function ParseDataType(ByVal dtColumn As DataColumn) As Integer
        Select Case Type.GetTypeCode(dtColumn.DataType)
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32, TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                Return 3
            Case TypeCode.Boolean
                Return 11
            Case TypeCode.DateTime
                Return 7
            Case TypeCode.String
                Return 200
            Case Else
                Return 0
        End Select

    End Function

    ''' <summary>
    ''' Writes bank details into adr\bank\00.txt to 99.txt, by the last two digits of the address
    ''' number, in address and bank-number order. The files use the same three-line header layout
    ''' and code page 1252 as the contact files.
    ''' </summary>
    Public Function ExportiereBankSQLtoFile() As Boolean
        Dim strSQL As String
        strSQL = "SELECT tblAdressen.iAdressNummer, tblAdressenBankverbindungen.* FROM tblAdressen INNER JOIN"
        strSQL = strSQL & " tblAdressenBankverbindungen ON tblAdressen.GUIDAdresse = tblAdressenBankverbindungen.GUIDAdresse order by iadressnummer,iIDBankverbindung"

        Dim Datenclass As New AdrrelDS("selvolio", m_quellPoolKuerzel, False, True, True)
        Dim dbReader As DbDataReader = Datenclass.Fill_Data(strSQL)

        Dim bankverbindungsListe As List(Of String) = New List(Of String)

        'Fill the list with 100 Files
        Dim FileContent As String = "lAdrNr|sBankname|sBankleitzahl|sBankort|sKontonummer|bStandardBank|sKontoInhaber|sIBAN|sBIC|sBemerkung|sMandatsRefNr|sMandatsDatum|bFirmenlastschrift" & vbNewLine
        FileContent = FileContent & "3|200|200|200|200|11|200|200|200|200|200|200|11" & vbNewLine
        FileContent = FileContent & "4|60|10|35|15|2|40|34|11|50|50|10|2" & vbNewLine
        For i As Integer = 0 To 99
            bankverbindungsListe.Add(FileContent)
        Next


        'now start append the File s
        If dbReader.HasRows Then
            Do While dbReader.Read
                Dim sTemp As String
                Dim lAdrNr As String
                Dim SubDir As Integer
                lAdrNr = dbReader("iadressnummer").ToString
                SubDir = lAdrNr.RASubString(lAdrNr.Length - 2, 2)
                sTemp = lAdrNr & "|" & dbReader("sGeldinstitut").ToString & "|"
                sTemp = sTemp & dbReader("sBLZ").ToString & "|"
                sTemp = sTemp & dbReader("sGeldinstitutOrt").ToString & "|"
                sTemp = sTemp & dbReader("sKontoNummer").ToString & "|"
                ' CInt of a Boolean gives -1 for True and 0 for False, so both flag columns hold
                ' -1 or 0.
                sTemp = sTemp & CInt(dbReader("bStandardBankverbindung")).ToString & "|"
                ' A "|" inside the account holder is replaced by the text _124 so it cannot split
                ' the row. The other fields are written as read.
                sTemp = sTemp & dbReader("sKontoInhaber").ToString.Replace("|", "_124") & "|"
                sTemp = sTemp & dbReader("sIBAN").ToString & "|"
                sTemp = sTemp & dbReader("sBIC").ToString & "|"
                sTemp = sTemp & dbReader("sBemerkung").ToString & "|"
                sTemp = sTemp & dbReader("sMandatsRefNr").ToString & "|"
                sTemp = sTemp & dbReader("sMandatsDatum").ToString & "|"
                sTemp = sTemp & CInt(dbReader("bFirmenlastschrift")).ToString & vbNewLine

                bankverbindungsListe(SubDir) = bankverbindungsListe(SubDir) & sTemp

            Loop
        End If

        'und speichern
        Dim sPath As String = Path.Combine(m_zielpath, "adr", "bank")
        If Directory.Exists(sPath) = False Then
            Directory.CreateDirectory(sPath.ToLower)
        End If

        For i As Integer = 0 To 99
            FileIO.FileSystem.WriteAllText(Path.Combine(sPath, i.ToString("00") & ".txt"), bankverbindungsListe.Item(i), False, Encoding.GetEncoding(1252))
        Next

    End Function

End Class
