' Updates the status line of one electronic file (Akte) in the shared log ablage_w.txt under the
' pool path. The function reads the whole log as Windows-1252 text and finds the most recent entry
' header for the given file number. It then either replaces a known status text inside that entry
' or adds the new text as an indented line at the end of the entry. The file is rewritten only
' when the content changed, and only such a rewrite makes the function return True.
Imports System.IO
Imports System.Text

Public Class clsAktenablage
	Private Const _ASCII_032 As String = " "


	''' <summary>
	''' Aktuallisieren des Ablageprotokolls in EAkte
	''' </summary>
	''' <param name="AktenNr">Nummer der E-Akte</param>
	''' <param name="NeuerText">neuer Text für Ablage preotokoll</param>
	Public Shared Function AblageprotokollAktualisieren(AktenNr As String, NeuerText As String) As Boolean
		Dim blnContentChanged As Boolean = False
		Dim isAddenum As Boolean
		Dim blnSuccess    As Boolean = False
		Dim originaleFileLength As Integer
		Dim id_rest As Integer
		Dim id_tmp As Integer
		Dim pos As Integer
		Dim nextPos As Integer
		Dim nextEntryPos As Integer
		Dim oneString As String = String.Empty
		Dim lastText As String  = String.Empty
		Dim searchStr As String
		Dim filePath As String  = String.Empty
		Dim fs As System.IO.FileStream

		'es existiert eine Akte;  Ablageprotokoll aktualisieren
		Dim textList As String() = New String(3) {"Go Archiv wird erstellt.", "Archivierungsauftrag erstellt", """E-Akten PDF-Archive erstellen"" nicht aktiv", "Archivierungsauftrag abgebrochen"}

		filePath = Path.Combine(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sPoolPath, "pr", "ablage_w.txt")

		If System.IO.File.Exists(filePath) Then
			fs = New System.IO.FileStream(filePath, System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.ReadWrite)
			If Not (fs Is Nothing) Then
				originaleFileLength = System.Convert.ToInt32(fs.Length)
				Dim b(originaleFileLength - 1) As Byte
				pos = 0
				Do While originaleFileLength > 0
					id_tmp = fs.Read(b, pos, originaleFileLength)
					If originaleFileLength > 0 Then
						pos = pos + id_tmp
						originaleFileLength = originaleFileLength - id_tmp
					End If
				Loop
				nextPos = 0
				id_rest = 0
				' The trailing space keeps file "12" from matching entries of file "123": AktenNr
				' "12" gives the search text "] - Akte 12 ".
				searchStr = "] - Akte " & AktenNr & " "
				lastText = System.Text.Encoding.GetEncoding(1252).GetString(b)
				' Each pass searches again from just past the previous hit, so nextPos ends at the
				' last header for this file, which is its most recent entry.
				Do
					id_rest = lastText.IndexOf(searchStr, id_rest)
					If id_rest >= 0 Then
						nextPos = id_rest
						id_rest = id_rest + searchStr.Length
					End If
				Loop While id_rest >= 0

				If nextPos >= 0 Then
					' nextEntryPos is the end of the current entry: the next header of any file,
					' or -1 when the entry runs to the end of the text.
					nextEntryPos = lastText.IndexOf("] - Akte", nextPos + 1)
					isAddenum = False
					' prüfen, ob unter den oben definierten Texten was gefunden wird
					For Each oneString In textList
						id_rest = lastText.IndexOf(oneString, nextPos)
						If id_rest >= 0 Then
							If nextEntryPos < 0 OrElse id_rest < nextEntryPos Then
								isAddenum = True
								Exit For
							End If
						End If
					Next
					If isAddenum Then
						' gefundener Text ist gleich dem neuen Text: nicht änderm wenn nicht
						If NeuerText <> oneString Then
							lastText = lastText.Substring(0, id_rest) & NeuerText & lastText.Substring(id_rest + oneString.Length)
							blnContentChanged = True
						End If
					Else

						' neuen Text erzeugen: nur Formatieung, wenn die Akte bis dato gar
						' kein Protokoll verzeichnet
						id_rest = lastText.IndexOf(Environment.NewLine & Environment.NewLine, nextPos + 1)
						' A blank line after the header marks the end of the entry, and the
						' indented new line is inserted just before that blank line.
						If id_rest >= 0 Then
							lastText = lastText.Substring(0, id_rest) & Environment.NewLine & "   " & NeuerText & lastText.Substring(id_rest)
							blnContentChanged = True
						Else
							' Without a blank line the entry is taken to run to the end of the
							' log, so the text is appended there with a closing blank line.
							If Not lastText.EndsWith(Environment.NewLine) Then
								lastText = lastText & Environment.NewLine
							End If
							lastText = lastText & "   " & NeuerText & Environment.NewLine & Environment.NewLine
							blnContentChanged = True
						End If
					End If
				End If
				fs.Close()
			End If

			If blnContentChanged Then
				' Truncate empties the existing file before the re-encoded text is written, and
				' FileShare.None blocks other access while writing.
				fs = New System.IO.FileStream(filePath, System.IO.FileMode.Truncate, System.IO.FileAccess.Write, System.IO.FileShare.None)
				If Not (fs Is Nothing) Then
					Dim b() As Byte = System.Text.Encoding.GetEncoding(1252).GetBytes(lastText)
					fs.Write(b, 0, b.Length)
					fs.Close()
					blnSuccess = True
				End If
			End If

		End If
		Return blnSuccess
	End Function

End Class
