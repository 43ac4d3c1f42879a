' Reads and writes an audit log kept in one Access database per year, each named zvp plus a
' four-digit year and stored in the protocol folder. Reading lists the yearly files and keeps
' those whose year passes the filter's Aktenfilter. It opens each through a LINQ data context,
' filters Allgemein rows by action and user, maps them to ProtokollItem and, when the detail level
' asks for it, attaches the Details rows matched by AlgId, raising OnProgress along the way.
' Writing picks the file from the item's Jahrgang, creates it when missing, inserts the Allgemein
' row and then its details keyed by the highest SatzNr. Cancellation is polled per row and makes
' the read return an empty list.
Imports System.Linq
Imports selvolio.zv.Foko
Imports selvolio.zv.Protokoll.IO.Data
Imports System.Data.OleDb
Imports selvolio.zv.Core
Imports selvolio.zv.Protokoll.IO
Imports log4net

Namespace Protokoll
    Class ProtokollManager
        Implements IProtokollManager

        ''' <summary>
        ''' Logger used for database creation and for write failures.
        ''' </summary>
        Private ReadOnly _logger As ILog = LibFactory.GetLogger()

        ''' <summary>
        ''' Builds a LINQ data context over an OleDb connection for the given file. Deferred loading
        ''' is on and an empty DataLoadOptions is set, so Details are not prefetched but queried per
        ''' row in GetProtokollInternal. The caller disposes the returned context.
        ''' </summary>
        Private Function GetDataBase(ByVal file As String) As IO.Data.DataBase
            Dim mconnection = New OleDbConnection(IO.Data.Utils.GetConnectionString(file))
            Dim _db = New IO.Data.DataBase(mconnection) With {.DeferredLoadingEnabled = True}
            Dim lo = New System.Data.Linq.DataLoadOptions()
            _db.LoadOptions = lo
            Return _db
        End Function

        ''' <summary>
        ''' Raised with pos out of max plus a text; GetProtokollInternal first reports 0 of 100,
        ''' then switches to a scale of 100 units per database plus one.
        ''' </summary>
        Public Event OnProgress(ByVal pos As Int32, ByVal max As Int32, ByVal info As String) Implements IProtokollManager.OnProgress

        Private Sub DoProgress(ByVal pos As Int32, ByVal max As Int32, ByVal info As String)
            RaiseEvent OnProgress(pos, max, info)
        End Sub

        ''' <summary>
        ''' Public entry point; delegates wholly to GetProtokollInternal.
        ''' </summary>
        Public Function GetProtokoll(ByVal filter As ProtokollFilter, ByRef errorText As String) As IList(Of ProtokollItem) Implements IProtokollManager.GetProtokoll
            Return GetProtokollInternal(filter, errorText)
        End Function

        Private Function GetDataBases() As IEnumerable(Of String)
            ' Lists the yearly files by the zvp????.mdb pattern; names that match the pattern but
            ' do not parse as a number are dropped later in GetYearFromDb.
            Return System.IO.Directory.GetFiles(ZvUtils.GetZVProtocolPath, "zvp????.mdb")
        End Function

        ''' <summary>
        ''' Builds the path of a year's file, padding the year to four digits, e.g. year 987 gives
        ''' zvp0987.mdb, the same form GetYearFromDb parses back.
        ''' </summary>
        Private Function GetDataBase(ByVal year As Int32) As String
            Return System.IO.Path.Combine(ZvUtils.GetZVProtocolPath, String.Format("zvp{0:0000}.mdb", year))
        End Function

        ''' <summary>
        ''' Drops the three-character prefix from the file name without extension and parses the
        ''' rest, e.g. zvp0987 yields 987; a non-numeric rest yields an empty nullable so the file
        ''' is skipped.
        ''' </summary>
        Private Function GetYearFromDb(ByVal dbFile As String) As Int32?
            Dim dir = System.IO.Path.GetFileNameWithoutExtension(dbFile)
            Dim search = dir.Substring(3)
            Dim year As Int32 = 0
            If Int32.TryParse(search, year) Then
                Return New Int32?(year)
            Else
                Return New Int32?
            End If
        End Function

        ''' <summary>
        ''' Keeps only files whose parsed year passes filter.Aktenfilter.Check; files without a
        ''' parsable year are skipped, and an empty folder gives an empty list.
        ''' </summary>
        Private Function GetFilteredDataBases(ByVal filter As ProtokollFilter) As IEnumerable(Of String)
            Dim result = New List(Of String)
            For Each db In GetDataBases()
                Dim year = GetYearFromDb(db)
                If year.HasValue Then
                    Dim b = filter.Aktenfilter
                    Dim c = b.Check(year.Value)
                    If c Then
                        result.Add(db)
                    End If
                End If
            Next
            Return result
        End Function

        Private Function GetProtokollInternal(ByVal filter As ProtokollFilter, ByRef errorText As String) As IList(Of ProtokollItem)
            Dim aborted As Boolean = False
            DoProgress(0, 100, "Lese Protokolldaten..")

            Dim dbs = GetFilteredDataBases(filter)

            ' Each database gets a band of 100 progress units plus one extra, so the max is never
            ' zero; with three files the max is 301 and the second file starts at 101.
            Dim progressMax = dbs.Count * 100 + 1
            Dim progress = 1
            Dim progressStep As Integer
            Dim dbc = 0

            Dim info As String = String.Empty
            DoProgress(progress, progressMax, info)

            Dim result = New List(Of ProtokollItem)
            For Each db In dbs
                ' Start of this database's band, computed before dbc is incremented so the first
                ' file begins at 1.
                progress = dbc * 100 + 1
                dbc += 1

                info = String.Format("Lese {0}...", System.IO.Path.GetFileName(db))
                DoProgress(progress, progressMax, info)

                Using dataBase = Me.GetDataBase(db)
                    ' Action and user filters apply only when their lists are non-empty; an empty
                    ' list means no restriction on that field.
                    Dim item = dataBase.Allgemein.AsEnumerable()
                    If filter.Vorgänge.Any Then
                        item = item.Where(Function(item1) filter.Vorgänge.Contains(item1.Aktion))
                    End If
                    If filter.Benutzer.Any Then
                        item = item.Where(Function(item1) filter.Benutzer.Contains(item1.Benutzer))
                    End If

                    ' Count enumerates the query once and the loop below enumerates it again; a
                    ' database with no matching rows is skipped, which also avoids dividing by
                    ' zero in the step.
                    Dim itemCount = item.Count
                    If itemCount = 0 Then
                        Continue For
                    End If

                    Dim progress1 As Double = progress
                    ' Spreads the band's 100 units over the rows, e.g. 400 rows give 0.25 per row,
                    ' so progress moves by one unit every four rows.
                    Dim progressStep1 As Double = 100 / itemCount

                    For Each alg In item
                        ' Cancellation is checked before each row; when set, the inner loop ends,
                        ' the outer loop ends after this database, and the collected result is
                        ' cleared.
                        If filter.CancellationPending Then
                            aborted = True
                            Exit For
                        End If
                        Dim pItem = New ProtokollItem()
                        AssignMethods.Assign(pItem, alg)

                        progress1 += progressStep1
                        ' Progress is raised only when the rounded value advances, so the event
                        ' does not fire for every row; Math.Min caps it at progressMax.
                        progressStep = Convert.ToInt32(progress1)
                        If progressStep > progress Then
                            progress = Math.Min(progressStep, progressMax)
                            DoProgress(progress, progressMax, info)
                        End If

                        ' filter.Check runs on the mapped item, so it sees ProtokollItem fields
                        ' rather than raw rows; only items that pass are kept.
                        If filter.Check(pItem) Then
                            If filter.DetailLevel = FokoEinzelFilter.AnzeigeDetails.Detailliert Then
                                ' Details are queried per kept row by matching AlgId against the
                                ' row's Id, and only at the Detailliert level.
                                For Each detail In (From d In dataBase.Details Where d.AlgId = alg.Id Select d)
                                    Dim detail1 = New ProtokollDetail()
                                    AssignMethods.Assign(detail1, detail)
                                    pItem.Details.Add(detail1)
                                Next
                            End If
                            result.Add(pItem)
                        End If
                    Next

                    If aborted Then
                        Exit For
                    End If
                End Using
            Next

            ' Final report sets progress to full, whether the read finished or was cancelled.
            DoProgress(progressMax, progressMax, info)
            If aborted Then
                result.Clear()
            End If
            Return result
        End Function

        ''' <summary>
        ''' The Foko's Jahrgang decides the target file, the same yearly file the reader selects by
        ''' year. A missing file is created before the Try, so creation errors reach the caller.
        ''' Returns True on success; exceptions inside the Try are logged as fatal and give False.
        ''' </summary>
        Public Function WriteProtokoll(ByVal item As ProtokollItem, ByRef errorText As String) As Boolean Implements IProtokollManager.WriteProtokoll
            Dim dbFile As String = GetDataBase(item.Foko.Jahrgang)
            If Not System.IO.File.Exists(dbFile) Then
                CreateAccessDb(dbFile)
            End If
            Try
                Using connection = New OleDbConnection(IO.Data.Utils.GetConnectionString(dbFile))
                    connection.Open()
                    AddProtokollItem(item, connection)
                    ' Details need the SatzNr of the row just inserted, read as the table's
                    ' highest SatzNr on the same connection; if that is not an Int32 the details
                    ' are not written.
                    If item.Details.Any Then
                        Dim lastId = GetLastAllgemeinId(connection)
                        If lastId.HasValue Then
                            AddProtokollDetails(item, connection, lastId.Value)
                        End If
                    End If
                    Return True
                End Using
            Catch ex As Exception
                _logger.Fatal(ex.Message, ex)
            End Try
            Return False
        End Function

        ''' <summary>
        ''' One INSERT per detail, each with its own command, all carrying the given Allgemein
        ''' number. Null old and new values are sent as DBNull so the nullable columns receive NULL.
        ''' </summary>
        Private Shared Sub AddProtokollDetails(ByVal item As ProtokollItem, ByVal connection As OleDbConnection, ByVal id As Int32)
            For Each d In item.Details
                Using ccom = connection.CreateCommand
                    Dim ddata = New IO.Data.Detail()
                    AssignMethods.Assign(ddata, d)
                    ccom.CommandText = "INSERT INTO Details (NrAllgemein,Änderungsart,WertAlt,WertNeu,TextAlt,TextNeu) VALUES (@nr,@aenderung,@walt,@wneu,@talt,@tneu);"
                    ccom.CommandType = CommandType.Text
                    ' OleDb binds parameters by position, so the order of this array must match
                    ' the column order in the INSERT text.
                    ccom.Parameters.AddRange(New OleDbParameter() {
                                                 New OleDbParameter("@nr", id),
                                                 New OleDbParameter("@aenderung", ddata.Änderung),
                                                 New OleDbParameter("@walt", If(ddata.WertAlt, CObj(DBNull.Value))),
                                                 New OleDbParameter("@wneu", If(ddata.WertNeu, CObj(DBNull.Value))),
                                                 New OleDbParameter("@talt", If(ddata.TextAlt, CObj(DBNull.Value))),
                                                 New OleDbParameter("@tneu", If(ddata.TextNeu, CObj(DBNull.Value)))
                                             })
                    ccom.ExecuteNonQuery()
                End Using
            Next
        End Sub

        Private Shared Function GetLastAllgemeinId(ByVal connection As OleDbConnection) As Int32?
            Using command = connection.CreateCommand
                command.CommandText = "SELECT Max(`SatzNr`) FROM `Allgemein`"
                command.CommandType = CommandType.Text
                Dim value = command.ExecuteScalar
                ' Max over an empty table returns DBNull, which fails the type test and yields an
                ' empty nullable.
                If TypeOf value Is Int32 Then
                    Return CType(value, Int32)
                End If
            End Using
            Return New Int32?
        End Function

        Private Shared Sub AddProtokollItem(ByVal item As ProtokollItem, ByVal connection As OleDbConnection)
            Dim time = DateTime.Now
            ' Drops the sub-second part of the current time before storing it in Datum.
            time = New DateTime(time.Year, time.Month, time.Day, time.Hour, time.Minute, time.Second)

            Dim dItem = New IO.Data.Allgemein()
            AssignMethods.Assign(dItem, item)

            Using command = connection.CreateCommand
                command.CommandText = "INSERT INTO Allgemein (Kontonummer,Unterkonto,Datum,Benutzer,Aktion,Buchungsart,Programm) VALUES (?,?,?,?,?,?,?);"
                command.CommandType = CommandType.Text
                ' Positional ? markers, so the order here must match the column list. Aktion and
                ' Buchungsart are clamped to zero or above, e.g. -1 is stored as 0.
                command.Parameters.AddRange(New OleDbParameter() {
                    New OleDbParameter("kontonummer", dItem.Kontonummer) With {.DbType = DbType.Int32},
                    New OleDbParameter("unterkonto", dItem.Unterkonto),
                    New OleDbParameter("datum", time) With {.DbType = DbType.DateTime},
                    New OleDbParameter("benutzer", dItem.Benutzer),
                    New OleDbParameter("aktion", Math.Max(0, CInt(dItem.Aktion))) With {.DbType = DbType.Int32},
                    New OleDbParameter("buchungsart", Math.Max(0, dItem.Buchungsart)) With {.DbType = DbType.Int32},
                    New OleDbParameter("programm", dItem.Programm)
                })
                command.ExecuteNonQuery()
            End Using
        End Sub

        ''' <summary>
        ''' Creates a yearly file by copying an empty Leer.mdb template from the mdb folder under
        ''' the platform's data path and clearing attributes such as read-only so the copy can be
        ''' written. It then creates the Allgemein table with an auto-increment SatzNr key, the
        ''' Details table and their indexes. File.Copy throws if the target exists; WriteProtokoll
        ''' calls this only when the file is missing.
        ''' </summary>
        Private Sub CreateAccessDb(ByVal databaseFile As String)
            _logger.Debug("Creating Database..")
            Dim source = System.IO.Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath, "mdb\Leer.mdb")
            System.IO.File.Copy(source, databaseFile)
            System.IO.File.SetAttributes(databaseFile, System.IO.FileAttributes.Normal)
            Using connection = New OleDbConnection(IO.Data.Utils.GetConnectionString(databaseFile))
                connection.Open()
                Using command = connection.CreateCommand
                    ' Column widths here bound the stored data: Unterkonto takes up to 3
                    ' characters and Programm up to 8.
                    command.CommandText = "CREATE TABLE Allgemein (SatzNr AUTOINCREMENT Not Null PRIMARY KEY, Kontonummer Integer NOT NULL, Unterkonto VarChar(3) NULL, Datum DateTime NOT NULL, Benutzer Integer NOT NULL, Aktion Integer NOT NULL, Buchungsart Integer NOT NULL, Programm VarChar(8) NOT NULL);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX Aktion ON Allgemein (Aktion);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX Benutzer ON Allgemein (Benutzer);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX Buchungsart ON Allgemein (Buchungsart);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX Datum ON Allgemein (Datum);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX Kontonummer ON Allgemein (Kontonummer);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX Programm ON Allgemein (Programm);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX Unterkonto ON Allgemein (Unterkonto);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    ' NrAllgemein holds the SatzNr of the owning Allgemein row; no foreign key is
                    ' declared, so the link is kept only by WriteProtokoll.
                    command.CommandText = "CREATE TABLE Details (NrAllgemein Integer Not Null, Änderungsart Integer NOT NULL, WertAlt Double NULL, WertNeu Double NULL, TextAlt VarChar(3) NULL, TextNeu VarChar(3) NULL);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX Änderungsart ON Details (Änderungsart);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
                Using command = connection.CreateCommand
                    command.CommandText = "CREATE INDEX NrAllgemein ON Details (NrAllgemein);"
                    command.CommandType = CommandType.Text
                    command.ExecuteNonQuery()
                End Using
            End Using
            _logger.Debug("Creating Database..done")
        End Sub
    End Class

End Namespace
