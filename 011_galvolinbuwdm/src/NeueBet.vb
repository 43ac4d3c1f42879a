' Helper functions for participants of a file record. They cache a conversion-state check, shorten
' file numbers, and look up contact person numbers from a file read through clsAktenroutinen. They
' build an XAdresse from a participant, map numbers to participation kinds, and insert a numbering
' index into text. SindAktenAufSQL decides both the participant limit and whether several contact
' persons are read from a participant's list.
Option Explicit On
Option Compare Binary
Imports galvolin.common.contracts
Imports galvolin.common.ramain
Imports galvolin.stm
Module NeueBet
	Public Const gklAnsprechpartnerMehrfachAuswahl As Short = 255
	''' <summary>
	''' Cached result of the conversion-state check: 0 means not yet checked, 1 true, -1 false, so
	''' the runtime is queried only once.
	''' </summary>
	Private glNeueBet_DEFAULT As Integer

	Function fbNeueBeteiligtenverwaltung() As Boolean
		' schneller Zugriff auf ParamNummer
		If glNeueBet_DEFAULT = 0 Then
			If RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ac_nv) Then
				glNeueBet_DEFAULT = 1
			Else
				glNeueBet_DEFAULT = -1
			End If
		End If
		fbNeueBeteiligtenverwaltung = (glNeueBet_DEFAULT = 1)
	End Function

	Public Function SepariereAktennummer(ByVal vsAktenNr As String) As String
		' Empty is returned when there is no slash or when any exception occurs.
		SepariereAktennummer = String.Empty
		Try
			vsAktenNr = Trim(vsAktenNr)
			Dim SlashPos As Integer = InStrRev(vsAktenNr, "/")
			If SlashPos Then
				Dim DarlehnsNummer As Integer = InStr(vsAktenNr, "-")
				If DarlehnsNummer Then
					' A dash anywhere cuts one character after it, e.g. "AB/12-3X" has its dash at
					' 6 and gives "AB/12-3".
					SepariereAktennummer = Left(vsAktenNr, DarlehnsNummer + 1)
				Else
					' Without a dash, two characters after the last slash are kept, e.g. "AB/12X"
					' has its slash at 3 and gives "AB/12".
					SepariereAktennummer = Left(vsAktenNr, SlashPos + 2)
				End If
			End If
		Catch
		End Try
	End Function

	Public Function GibAnsprechpartnerIndex(vsAkte As String, ByVal vlAdresse As Integer) As Integer
		GibAnsprechpartnerIndex = 0
		Try
			Dim i As Integer
			' Reads the file with its participants; the first participant whose address number
			' matches supplies the result, otherwise 0 is kept, also on exceptions.
			With New clsAktenroutinen().getakte_net(vsAkte, clsAktenroutinen.raEnumlleseart.raMitBeteiligten, True)
				If .sAktennummer IsNot Nothing Then
					Dim gooBet As clsAktenbeteiligter
					For i = 1 To DirectCast(.colAktenbeteiligte, List(Of clsAktenbeteiligter)).Count
						gooBet = DirectCast(.colAktenbeteiligte, List(Of clsAktenbeteiligter)).Item(i)
						If gooBet Is Nothing Then Continue For
						If gooBet.lAdressnummer = vlAdresse Then
							GibAnsprechpartnerIndex = gooBet.lAnsprechpartnerNr
							Exit For
						End If
					Next
				End If
			End With
		Catch
		End Try
	End Function

	Private Function SindAktenAufSQL() As Boolean
		Return RARuntime.Instance.RAbWelcherKonvertierungsStand(Konvertierungsstand.ac_sAk) Or BE_Lib.AufParameterAktiv(69)
	End Function

	Public Function GibMaximaleAnzahlUnterbeteiligte() As Integer
		' The limit is 99 when files are on SQL or parameter 69 is active, else 9.
		If SindAktenAufSQL() Then
			Return 99
		Else
			Return 9
		End If
	End Function

	Public Function GetXAdress(ByRef oBet As clsAktenbeteiligter) As XAdresse
		Dim xAdr As New XAdresse
		With xAdr
			' Address number 0 yields an XAdresse with an empty AdressID and no contact persons or
			' subject lines.
			If 0 <> oBet.lAdressnummer Then
				.UseAnsprechpartner = True
				.AdressID = oBet.lAdressnummer.ToString()
				.AnsprechpartnerAusAkte = GetAllAnsprechpartnerIndizes(oBet)
				.Betreffzeile1 = oBet.sBetreffzeile1
				.Betreffzeile2 = oBet.sBetreffzeile2
				.Betreffzeile3 = oBet.sBetreffzeile3
			Else
				.AdressID = String.Empty
			End If
		End With
		Return xAdr
	End Function

	Private Function GetAllAnsprechpartnerIndizes(ByRef oBet As clsAktenbeteiligter) As List(Of Integer)
		GetAllAnsprechpartnerIndizes = Nothing
		Dim lAP As Integer = oBet.lAnsprechpartnerNr
		' The marker 255 is handled like 0, so both read the participant's contact person list.
		If gklAnsprechpartnerMehrfachAuswahl = lAP Then lAP = 0
		If 0 = lAP Then
			' Mehrere Ansprechpartner
			If Not SindAktenAufSQL() Then Exit Function
			Try
				If oBet.AnsprechpartnerListe IsNot Nothing Then
					If 0 < oBet.AnsprechpartnerListe.Count Then
						Dim nCnt As Integer
						' A leading marker entry is skipped; if it is the only entry, the result
						' stays Nothing.
						If gklAnsprechpartnerMehrfachAuswahl = oBet.AnsprechpartnerListe(0).AnsprechpartnerNr Then
							If 1 < oBet.AnsprechpartnerListe.Count Then
								nCnt = 1
							Else
								nCnt = -1
							End If
						Else
							nCnt = 0
						End If
						If nCnt <> -1 Then
							GetAllAnsprechpartnerIndizes = New List(Of Integer)
							For i As Integer = nCnt To oBet.AnsprechpartnerListe.Count - 1
								lAP = oBet.AnsprechpartnerListe(i).AnsprechpartnerNr
								' Only positive numbers other than the marker are collected.
								If 0 < lAP And lAP <> gklAnsprechpartnerMehrfachAuswahl Then
									GetAllAnsprechpartnerIndizes.Add(lAP)
								End If
							Next

							' An empty list becomes Nothing, so callers check a single "none"
							' value.
							If 0 = GetAllAnsprechpartnerIndizes.Count Then
								GetAllAnsprechpartnerIndizes = Nothing
							End If
						End If
					End If
				End If
			Catch
				BE_Lib.GenerateError(Err.Number, "GetAllAnsprechpartnerIndizes")
			End Try
		Else
			' ein Ansprechpartner
			GetAllAnsprechpartnerIndizes = New List(Of Integer)
			GetAllAnsprechpartnerIndizes.Add(lAP)
		End If
	End Function

	Public Function GibBeteilArt(ByVal vlPHNr As Integer) As Integer
		' 11 to 30 gives 1, 31 to 50 gives 2, 81 to 100 gives 3, anything else (e.g. 60 or 5)
		' gives 0.
		If vlPHNr > 10 Then
			If vlPHNr < 31 Then Return 1
			If vlPHNr < 51 Then Return 2
			If vlPHNr > 80 AndAlso vlPHNr < 101 Then Return 3
		End If
		Return 0
	End Function

	Public Function MacheNummerierung(ByVal vsText As String, ByVal vlIndex As Integer) As String
		Dim ii As Integer
		Dim ij As Integer

		ii = InStr(vsText, "(#")

		If ii Then

			' With "A (#x) B" and index 2, "(#" is at 3 and ")" at 6, giving "A zu 2x B"; index 0
			' removes the bracket entirely, and a missing ")" leaves the text unchanged.
			ij = InStr(ii + 2, vsText, ")")

			If ij Then
				Dim st As String
				If vlIndex Then
					st = "zu " & vlIndex & Mid(vsText, ii + 2, ij - ii - 2)
				Else
					st = String.Empty
				End If

				vsText = Left(vsText, ii - 1) & st & Mid(vsText, ij + 1)
			End If
			MacheNummerierung = vsText
		Else
			' Without "(#", every "#" is replaced by the index, or removed when the index is 0.
			If vlIndex Then
				MacheNummerierung = Replace(vsText, "#", vlIndex)
			Else
				MacheNummerierung = Replace(vsText, "#", "")
			End If
		End If

	End Function

End Module
