' Loads and saves the per-year account file of the KontoTab table in a FibuDataset, and lists the
' years for which such files exist. The year's file name comes from RABildeSachKoName and is
' appended directly to the base path, which is either passed to the constructor or taken from the
' pool path. kontenFillBinary and kontenSave pick the same layout by comparing the year string
' with "2008". Later years use fixed binary records, and other years use 80-character text lines
' placed by account number. A save therefore writes to the same positions a load reads.
Imports System.IO
Imports galvolin.fib.FibuDataset
Imports galvolin.common.ramain

Friend Class KontenDatenFile
	Implements iKontenDaten

	Const FILE_NAME As String = "sach????.*"
	Const SUB_PATH As String = "\steuer"

	Private filePath As String

	''' <summary>
	''' Datafile für Sachkonten
	''' </summary>
	''' <param name="aFilePath">Akt MDB und Steuer</param>
	''' <remarks></remarks>
	Sub New(aFilePath As String)

		filePath = aFilePath

	End Sub

	''' <summary>
	''' Datafile für Sachkonten
	''' </summary>
	''' <remarks></remarks>
	Sub New()

		filePath = RARuntime.Instance.RAPlatz.sPoolPath

	End Sub

	''' <summary>
	''' Liefert alle Buchungsjahre in Form eines Jahres STRING Arrays aufsteigend sortiert
	''' </summary>
	''' <param name="sPoolpath">Poolpath mit Datapoolnamen</param>
	''' <param name="iStartjahr">Jahr ab dem das Datenarray gefüllt wird</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Friend Function listBuchungsjahre(sPoolpath As String, Optional iStartjahr As Integer = 0) As String() Implements iKontenDaten.listBuchungsjahre

		Dim Datei() As String
		Dim GetDateien As List(Of String) = New List(Of String)
		Dim i As String
		Dim MyError As Exception

		Try
			' Searches the steuer subfolder of the passed path, not filePath; any failure returns
			' a one-element array holding an empty string.
			Datei = Directory.GetFiles(sPoolpath & SUB_PATH, FILE_NAME)
			Array.Sort(Datei)
		Catch ex As Exception
			MyError = ex
			Return New String() {""}
		End Try

		For Each i In Datei
			'Datenarray füllen!
			i = Path.GetFileName(i).ToUpper.Replace("SACH", "").Replace(".EUR", "")
			If i.Length = 4 And Val(i) >= iStartjahr Then
				GetDateien.Add(i)
			End If
		Next

		Return GetDateien.ToArray

	End Function

	''' <summary>
	''' Füllt die Kontendatei ein
	''' </summary>
	''' <param name="theDS">IN/OUT FibuDataset</param>
	''' <param name="sBuchungsJahr">Year im Formet YYYY wenn leer aktuelles Jahr</param>
	''' <returns>Anzahl Sätze oder 0 wenn keine vorhanden, -1 Fehle beim lesen</returns>
	''' <remarks></remarks>
	Function kontenFillBinary(ByRef theDS As FibuDataset, Optional sBuchungsJahr As String = "") As Integer Implements iKontenDaten.kontenFillBinary

		Dim KontoDaten As BinaryReaderVB6 = Nothing

		If sBuchungsJahr.Length = 0 Then sBuchungsJahr = Now.Year.ToString
		Dim strDatei As String = RARuntime.Instance.RABildeSachKoName(sBuchungsJahr)

		strDatei = filePath & strDatei

		Try
			' An open failure returns -1 before KontoTab is cleared, so the table keeps its
			' earlier rows in that case.
			Dim fs As FileStream = File.Open(strDatei, FileMode.Open, FileAccess.Read, FileShare.Read)
			KontoDaten = New BinaryReaderVB6(fs)
		Catch ex As Exception
			Return -1
		End Try


		theDS.KontoTab.Clear()
		Try

			' String comparison: "2009" and later take the binary branch, while "2008" itself and
			' earlier years take the text-line branch.
			If sBuchungsJahr > "2008" Then
				'-------------------------------------------------ab 2008---------------------------------------------------------------------------

				Dim tmpZeileNew As KontoTabRow


				While KontoDaten.BaseStream.Position < KontoDaten.BaseStream.Length

					'Ist ein zukünftiges Feld müsste sonst eigentlich nummeriert 
					tmpZeileNew = theDS.KontoTab.NewKontoTabRow

					Try

						With tmpZeileNew
							' The number, written as a Short by kontenSave, is padded to four
							' digits, e.g. 42 becomes "0042".
							.sSachkonto = KontoDaten.BinReadInts(2, False).ToString("0000")
							.sBezeichnung = KontoDaten.BinReadString(50).Replace(vbNullChar, String.Empty).Trim
							.dAnfang = KontoDaten.BinReadDecimal()
							.dZugang = KontoDaten.BinReadDecimal()
							.dAbgang = KontoDaten.BinReadDecimal()
							.dSaldo = .dAnfang + .dZugang - .dAbgang
							.sMwSt = KontoDaten.BinReadString(6)

							Dim utmp As Double = Val(.sSachkonto)
							' 1000–1099 gives 3, 4000–4999 gives 2, 8000–8999 gives 1, all else 0;
							' e.g. 8400 yields "1". The text branch repeats this rule.
							If utmp >= 1000 And utmp <= 1099 Then
								.iArt = "3"
							ElseIf utmp >= 4000 And utmp <= 4999 Then
								.iArt = "2"
							ElseIf utmp >= 8000 And utmp <= 8999 Then
								.iArt = "1"
							Else
								.iArt = "0"
							End If

							' A tax field above 100 is read as hundredths: "1900" gives 19 before
							' toStringN2, while "7" stays 7; a blank field is kept as read.
							If .sMwSt.Trim <> "" Then
								If Val(.sMwSt) > 100 Then
									.sMwSt = toStringN2(Val(.sMwSt) / 100)
								Else
									.sMwSt = toStringN2(Val(.sMwSt))
								End If
							End If

							If .sMwSt.Contains("H") Then

							End If


							.iAddisonKonto = KontoDaten.BinReadInts(2, False)
							.iAuszugsnummer = KontoDaten.BinReadInts(2, False)
							.bMitBlatt = KontoDaten.ReadBoolean
							' Reads past the rest of the record so the next read starts at the
							' following one.
							KontoDaten.BinReadString(38)
							' Rows are added only for numbers of at most four characters and above
							' zero, with a non-empty description free of Chr(160); 12345 formats
							' to five characters and is skipped.
							If .sSachkonto.Length <= 4 AndAlso Val(.sSachkonto) > 0 Then
								If Not tmpZeileNew.sBezeichnung.Contains(Chr(160)) AndAlso tmpZeileNew.sBezeichnung.Length > 0 Then theDS.KontoTab.AddKontoTabRow(tmpZeileNew)
							End If
						End With
					Catch ex As Exception
						' A failing record is reported together with the stream position, and
						' reading continues.
						MsgBox(ex.Message & " " & KontoDaten.BaseStream.Position.ToString)
					End Try
				End While

				KontoDaten.Close()
				Return theDS.KontoTab.Count

			Else
				'-------------------------------------------------bis 2007---------------------------------------------------------------------------

				Dim Buffer As String = String.Empty
				Dim nCounter As Integer = 0

				While Not KontoDaten.EOF

					' nCounter counts every 80-character line read, skipped ones too, so the
					' line's position is the account number: the 1200th line becomes "1200". Blank
					' lines, "*" and lines containing Chr(255) are skipped.
					Dim tmpZeile As KontoTabRow = theDS.KontoTab.NewKontoTabRow
					While Not KontoDaten.EOF
						nCounter += 1
						Buffer = KontoDaten.BinReadString(80).Trim()
						If (Buffer.Length > 0 And Buffer <> "*" And Not Buffer.Contains(Chr(255))) Then Exit While
					End While

					If KontoDaten.EOF Then Exit While
					If Buffer.Contains(vbNullChar) Then Buffer = Buffer.Replace(vbNullChar, " ")
					With tmpZeile

						.sSachkonto = nCounter.ToString("0000")
						' Columns: description in 0–23, then opening, additions and disposals as
						' 12-character fields starting at 24, 36 and 48.
						.sBezeichnung = Buffer.RASubString(0, 24)
						.dAnfang = Val(RARuntime.Instance.RASubString(Buffer, 24, 12))
						.dZugang = Val(RARuntime.Instance.RASubString(Buffer, 36, 12))
						.dAbgang = Val(RARuntime.Instance.RASubString(Buffer, 48, 12))
						.dSaldo = .dAnfang + .dZugang - .dAbgang
						.sMwSt = String.Empty

						' A "*" after the first character splits off a tax code: "Miete*16H" gives
						' "Miete" and Val 16 formatted with two decimals plus "H"; if P and H both
						' appear, P wins.
						Dim iPos As Integer = .sBezeichnung.IndexOf("*")
						If iPos > 0 Then
							.sMwSt = .sBezeichnung.Substring(iPos + 1).Trim
							If .sMwSt > "" Then
								Dim Buffer1 As String = ""
								If .sMwSt.Contains("H") Then Buffer1 = "H"
								If .sMwSt.Contains("P") Then Buffer1 = "P"
								.sMwSt = Format(Val(.sMwSt), "0.00") & Buffer1
							End If
							.sBezeichnung = .sBezeichnung.Substring(0, iPos)
						End If

						If .sBezeichnung.Trim.Length = 0 Then .sBezeichnung = "Ohne Bezeichnung"

						Dim utmp As Double = Val(.sSachkonto)
						If utmp >= 1000 And utmp <= 1099 Then
							.iArt = "3"
						ElseIf utmp >= 4000 And utmp <= 4999 Then
							.iArt = "2"
						ElseIf utmp >= 8000 And utmp <= 8999 Then
							.iArt = "1"
						Else
							.iArt = "0"
						End If


						theDS.KontoTab.AddKontoTabRow(tmpZeile)
					End With

				End While

				KontoDaten.Close()
				Return theDS.KontoTab.Count
			End If

		Catch ex As Exception
			' Other errors close the reader and return -1; rows added so far stay in KontoTab.
			If KontoDaten IsNot Nothing Then KontoDaten.Close()
			Return -1
		End Try

	End Function

	''' <summary>
	''' Speichert die übergebenen Kontodaten 
	''' </summary>
	''' <param name="myFibuDS">DS mit den gelesenn Kontodaten</param>
	''' <param name="sjahrgang">Buchungsjahr</param>
	''' <returns>TRUE Wenn gespeichert wurde</returns>
	''' <remarks></remarks>
	Function kontenSave(myFibuDS As FibuDataset, sjahrgang As String) As Boolean Implements iKontenDaten.kontenSave

		Dim fs As FileStream = Nothing
		Dim sw As System.IO.BinaryWriter = Nothing
		Dim myBinWriter As BinaryWriterVB6

		'---------------------------------------------------------------
		' Bestimmen, welcher Dateiname benutzt werden soll
		'---------------------------------------------------------------
		Dim strDatei As String = RARuntime.Instance.RABildeSachKoName(sjahrgang)

		strDatei = filePath & strDatei

		Dim iCounter As Integer
		Dim bOK As Boolean = False

		' Up to ten open attempts with RABSleep(500) between them; the tenth failure shows the
		' exception and returns False. OpenOrCreate keeps the old file length, hence the padding
		' below.
		While iCounter < 10
			Try
				fs = New FileStream(strDatei, FileMode.OpenOrCreate, FileAccess.Write, FileShare.ReadWrite)
				iCounter = 10
			Catch ex As Exception
				iCounter += 1
				If iCounter < 10 Then
					RARuntime.Instance.RABSleep(500)
				Else
					MsgBox(ex.ToString)
					Return False
				End If

			End Try
		End While

		iCounter = 0
		myBinWriter = New BinaryWriterVB6
		While iCounter < 10
			Try
				sw = New System.IO.BinaryWriter(fs)

				If sjahrgang > "2008" Then
					'-------------------------------------------------ab 2008---------------------------------------------------------------------------

					For Each myrow As KontoTabRow In myFibuDS.KontoTab
						' Each record is 2 + 50 + 3×8 + 6 + 43 = 125 bytes, the size the padding
						' step divides by; a non-numeric number makes the Short conversion throw.
						sw.Write(CType(myrow.sSachkonto, Short))
						sw.Write(ConvertString_ToByteArray(myrow.sBezeichnung, 50))
						sw.Write(ConvertString_ToByteArray(myBinWriter.BinWriteDecimal(myrow.dAnfang), 8))
						sw.Write(ConvertString_ToByteArray(myBinWriter.BinWriteDecimal(myrow.dZugang), 8))
						sw.Write(ConvertString_ToByteArray(myBinWriter.BinWriteDecimal(myrow.dAbgang), 8))
						sw.Write(ConvertString_ToByteArray(myrow.sMwSt, 6))
						sw.Write(ConvertString_ToByteArray(New String(Chr(0), 43), 43))
					Next

					' Remaining old records become blank ones: 3 records (375 bytes) in a
					' 1250-byte file give MinRec 3 and maxrec 9, so 7 blanks refill it to 1250
					' bytes.
					If sw.BaseStream.Position < fs.Length Then

						Dim MinRec As Integer = CInt(sw.BaseStream.Position / 125)
						Dim maxrec As Integer = CInt(fs.Length / 125 - 1)
						For i = MinRec To maxrec
							sw.Write(CShort(0))
							sw.Write(ConvertString_ToByteArray(Space(50), 50))
							sw.Write(ConvertString_ToByteArray(myBinWriter.BinWriteDecimal(0), 8))
							sw.Write(ConvertString_ToByteArray(myBinWriter.BinWriteDecimal(0), 8))
							sw.Write(ConvertString_ToByteArray(myBinWriter.BinWriteDecimal(0), 8))
							sw.Write(ConvertString_ToByteArray(Space(6), 6))
							sw.Write(ConvertString_ToByteArray(New String(Chr(0), 43), 43))
						Next

					End If

				Else
					'-------------------------------------------------bis 2007---------------------------------------------------------------------------

					Dim dvSachkonten As DataView = myFibuDS.KontoTab.DefaultView
					' One 80-character line per number from 1 to 9999, so a line's position
					' encodes the number as the reader's nCounter expects; missing numbers get
					' spaces, and a duplicated number gets only its first row.
					For I = 1 To 9999
						Dim tmpZeile As String = String.Empty
						dvSachkonten.RowFilter = "sSachkonto='" & I.ToString.PadLeft(4, "0"c) & "'"

						Dim curzeile As KontoTabRow

						If dvSachkonten.Count > 0 Then
							curzeile = CType(dvSachkonten(0).Row, KontoTabRow)
							' Description and tax are joined with "*", commas become dots, and the
							' result is cut to 24 characters: "Bank" and "19,00" give
							' "Bank*19.00". An empty tax leaves a trailing "*", which the reader
							' reads back as an empty tax.
							tmpZeile = Left((curzeile.sBezeichnung.Trim & "*" & curzeile.sMwSt.Trim.Replace(",", ".")).PadRight(24, " "c), 24)
							tmpZeile &= FormatiereBetrag(curzeile.dAnfang)
							tmpZeile &= FormatiereBetrag(curzeile.dZugang)
							tmpZeile &= FormatiereBetrag(curzeile.dAbgang).PadRight(80, " "c)
							tmpZeile = RARuntime.Instance.RAToOem(tmpZeile)

						Else
							tmpZeile = New String(" "c, 80)
						End If

						sw.Write(ConvertString_ToByteArray(tmpZeile, 80))
						sw.Flush()
					Next
				End If


				sw.Flush()
				bOK = True
				iCounter = 10
			Catch ex As Exception
				iCounter += 1
				If iCounter < 10 Then
					RARuntime.Instance.RABSleep(500)
				Else
					MsgBox(ex.ToString)
					Return False
				End If

			Finally
				sw.Close()
				fs.Close()
			End Try
		End While

		Return bOK

	End Function

End Class
