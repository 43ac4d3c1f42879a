Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.out.Printer

Namespace printword
''' <summary>
''' The print schemes of the print dialogs: the shared ones in Benutzer\32WWDrck.ini of the data path; the individual one and the
''' user's printers, trays and attachment settings in the dialog's own INI file.
''' </summary>
Friend Class DruckschemenVerwaltung

	Const ksSchemaSection As String = "Druckschemata"
	Const ksSaveSection As String = "DruckSaveschema"
	Const ksSchemaKey_LastUsed As String = "SchemaAktuell"
	Const ksSchemaKey_LastIndex As String = "Schemazahl"
	Const ksSchemaIndividuell As String = "Individuell"
	Const ksAnlagenSection As String = "Anlagen"

	Dim oDruckschemata As New Dictionary(Of String, DruckSchema)
	Dim oSchemaAktiv As DruckSchema
	Dim sIniFileL As String
	Dim sIniFileG As String
	Dim sDefaultPrinter As String
	Dim oXPTrace As galvolin.common.xptrace.XPTrace
	Dim bStandardModus As Boolean
	Dim bIstVerwalter As Boolean
	Dim oPrinterCache As Dictionary(Of String, PrinterInfo)

	''' <summary>Text of a conversion of the old schemes done on creation, empty when none was needed.</summary>
	Public ReadOnly Property Konvertierungstext As String = String.Empty

	Public ReadOnly Property VerwalterRecht As Boolean
		Get
			Return bIstVerwalter
		End Get
	End Property

	Public ReadOnly Property SchemaAktiv As DruckSchema
		Get
			Return oSchemaAktiv
		End Get
	End Property

	''' <summary>The fax printer of the output settings ([Ausgabe] Fax), empty when none is set.</summary>
	Public ReadOnly Property Faxdrucker As String
		Get
			Return RARuntime.Instance.RAGetProfile("Ausgabe", "Fax", String.Empty, sIniFileL)
		End Get
	End Property

	Public Property AnlageBemerkungAlsStempel As Boolean
	Public Property AnlageGesammeltEinePDF As Boolean
	Public Property AnlageWieOriginal As Boolean
	Public Property AnlagenImmerPDF As Boolean

	''' <summary>
	''' Reads the schemes (after converting the old [Druckschema Word] ones where needed) and activates the scheme of the letterhead
	''' sBKDruckschema, else the one used last, else the individual one.
	''' </summary>
	Public Sub New(ByVal sIniFile As String, ByVal oTrace As galvolin.common.xptrace.XPTrace, ByVal sBKDruckschema As String, ByVal bVerwalter As Boolean)
		sIniFileL = sIniFile
		sIniFileG = RARuntime.Instance.RAAddBackSlash(RARuntime.Instance.RAPlatz.sDatPath) & "Benutzer\32WWDrck.ini"
		oXPTrace = oTrace
		bIstVerwalter = bVerwalter
		sDefaultPrinter = Printer.GetDefaultPrinter()
		If clsDruckschemaKonverter.KonvertierungErforderlich() Then
			If clsDruckschemaKonverter.Konvertiere(oXPTrace) = clsDruckschemaKonverter.KonvertStatus.conversionFailed Then
				_Konvertierungstext = "Es traten Fehler während der Konvertierung auf!"
			Else
				_Konvertierungstext = "Druckschemakonvertierung erfolgreich!"
			End If
		End If
		LiesSchemata()
		AnlageBemerkungAlsStempel = Val(RARuntime.Instance.RAGetProfile(ksAnlagenSection, "DruckStempel", "", sIniFileL)) = 1
		AnlageGesammeltEinePDF = Val(RARuntime.Instance.RAGetProfile(ksAnlagenSection, "DruckKomplett", "", sIniFileL)) = 1
		AnlageWieOriginal = Val(RARuntime.Instance.RAGetProfile(ksAnlagenSection, "WieOriginal", "", sIniFileL)) = 1
		AnlagenImmerPDF = Val(RARuntime.Instance.RAGetProfile(ksAnlagenSection, "ImmerPDF", "", sIniFileL)) = 1
		Dim sSchema As String = DruckSchemaZuBK(sBKDruckschema)
		If String.IsNullOrEmpty(sSchema) OrElse Not ExistiertSchema(sSchema) Then sSchema = SchemaLastUsed_Get()
		If Not ChangeAktivesSchema(sSchema) Then ChangeAktivesSchema(ksSchemaIndividuell)
	End Sub

	''' <summary>The shared schemes 1 to Schemazahl, then the individual one of the own INI file (a new one when there is none).</summary>
	Private Sub LiesSchemata()
		For iIndex As Integer = 0 To GetMaxUsedIndex()
			For Each sIni As String In {sIniFileG, sIniFileL}
				Dim sWert As String = RARuntime.Instance.RAGetProfile(ksSchemaSection, iIndex.ToString, String.Empty, sIni)
				If String.IsNullOrEmpty(sWert) Then Continue For
				Dim sName As String = sWert.Split("|"c)(0)
				' The individual scheme counts only from the own INI file, the shared ones only from the global one.
				If (sIni = sIniFileL) <> (sName = ksSchemaIndividuell) Then Continue For
				Dim sSaving As String = RARuntime.Instance.RAGetProfile(ksSaveSection, sName, String.Empty, sIni)
				oDruckschemata(sName) = New DruckSchema(sWert, sSaving, iIndex)
			Next
		Next
		If Not oDruckschemata.ContainsKey(ksSchemaIndividuell) Then
			oDruckschemata(ksSchemaIndividuell) = New DruckSchema(ksSchemaIndividuell, 0)
		End If
	End Sub

	''' <summary>Activates the scheme of that name and records it as used last; False when there is none.</summary>
	Public Function ChangeAktivesSchema(ByVal sBezeichnung As String) As Boolean
		Dim oSchema As DruckSchema = GetSchemaFromName(sBezeichnung)
		If oSchema Is Nothing Then Return False
		oSchemaAktiv = oSchema
		SchemaLastUsed_Set(sBezeichnung)
		Return True
	End Function

	''' <summary>
	''' The printer the user saved for the active scheme ([PrinterProfiles] Printer{O|A|LA}_scheme, as the print dialogs write it),
	''' with its trays in sSchacht1 and sSchachtF; empty when none was saved.
	''' </summary>
	Public Function GetLocalSavedPrinter(ByRef sSchacht1 As String, ByRef sSchachtF As String, ByVal eDrucker As DSchemawerte) As String
		If oSchemaAktiv Is Nothing Then Return String.Empty
		Dim sKennung As String
		Select Case eDrucker
			Case DSchemawerte.Original_Drucker : sKennung = "O"
			Case DSchemawerte.Abschrift_Drucker : sKennung = "A"
			Case Else : sKennung = "LA"
		End Select
		Dim sSchema As String = oSchemaAktiv.GetValue(DSchemawerte.Name, False)
		sSchacht1 = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterTray" & sKennung & "1_" & sSchema, String.Empty, sIniFileL).Replace(Chr(34), "")
		sSchachtF = RARuntime.Instance.RAGetProfile("PrinterProfiles", "PrinterTray" & sKennung & "F_" & sSchema, String.Empty, sIniFileL).Replace(Chr(34), "")
		Return RARuntime.Instance.RAGetProfile("PrinterProfiles", "Printer" & sKennung & "_" & sSchema, String.Empty, sIniFileL)
	End Function

	''' <summary>Writes the four attachment settings to [Anlagen] of the own INI file.</summary>
	Public Sub SchreibEinstellungenAnlagen()
		RARuntime.Instance.RAPutProfile(ksAnlagenSection, "DruckStempel", If(AnlageBemerkungAlsStempel, "1", "0"), sIniFileL)
		RARuntime.Instance.RAPutProfile(ksAnlagenSection, "DruckKomplett", If(AnlageGesammeltEinePDF, "1", "0"), sIniFileL)
		RARuntime.Instance.RAPutProfile(ksAnlagenSection, "WieOriginal", If(AnlageWieOriginal, "1", "0"), sIniFileL)
		RARuntime.Instance.RAPutProfile(ksAnlagenSection, "ImmerPDF", If(AnlagenImmerPDF, "1", "0"), sIniFileL)
	End Sub

	Public Function DruckschemaUmbenennen(ByVal sNeu As String) As Boolean
		Dim bResult As Boolean = False
		If GetSchemaFromName(sNeu) Is Nothing Then
			If oSchemaAktiv IsNot Nothing Then
				Dim sAlt As String = oSchemaAktiv.GetValue(DSchemawerte.Name, False)
				If oSchemaAktiv.Rename(sNeu) Then
					If SpeichereSchema(False) = True Then
						'umbenanntes Schema immer global
						Call RARuntime.Instance.RAPutProfile(ksSaveSection, sAlt, String.Empty, sIniFileG)
						bResult = True
					End If
				End If
			End If
		Else
			MsgBox("Druckschema mit dieser Bezeichnung schon vorhanden." & vbCr & "Bitte wählen Sie eine andere Bezeichnung.", , "Druckschema umbenennen")
		End If
		Return bResult
	End Function

	Public Function SpeichereAktuellesSchema() As Boolean
		Dim bResult As Boolean = False
		If CanChangeValues() Then
			bResult = SpeichereSchema(True)
		End If
		Return bResult
	End Function

	Private Function SpeichereSchema(ByVal bWithChanges As Boolean) As Boolean
		Dim bResult As Boolean = False
		Try
			' Two entries are written: one under the ID in Druckschemata, one under the name
			' in DruckSaveschema. ChangesSaved runs only after both writes succeed; any
			' exception shows its message and returns False.
			Dim sFull As String = oSchemaAktiv.GetFullStringForINI(False, bWithChanges)
			Dim sKey As String = oSchemaAktiv.ID.ToString
			Dim sBezeichnung As String = oSchemaAktiv.GetValue(DSchemawerte.Name, False)
			' Only the scheme named Individuell goes to the local INI; every other scheme goes
			' to the global one.
			Dim sIniFile As String = CStr(IIf(sBezeichnung = ksSchemaIndividuell, sIniFileL, sIniFileG))
			'in Druckschemata speichern (Nummer = Liste)
			RARuntime.Instance.RAPutProfile(ksSchemaSection, sKey, sFull, sIniFile)
			'in DruckSaveschema speichern, um gleichnamiges vor dem Beschreiben zu schützen
			sFull = oSchemaAktiv.GetFullStringForINI(True, bWithChanges)
			RARuntime.Instance.RAPutProfile(ksSaveSection, sBezeichnung, sFull, sIniFile)
			If bWithChanges Then oSchemaAktiv.ChangesSaved()
			bResult = True
		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
		Return bResult
	End Function

	Public Sub FuelleListe(ByRef oCombobox As ComboBox)
		'ByRef Argumente sind erforderlich, zb ToolbarDropdown oder Combobox
		oCombobox.Items.Clear()
		For Each sKey As String In oDruckschemata.Keys
			oCombobox.Items.Add(sKey)
		Next sKey
	End Sub

	Public Function LoescheSchema() As Boolean
		Dim bResult As Boolean = False
		If CanDeleteOrRename() Then
			Dim sAlt As String = oSchemaAktiv.GetValue(DSchemawerte.Name, False)
			Dim index As Integer = oSchemaAktiv.ID
			' An empty value clears the scheme's entry under its ID in the global INI.
			RARuntime.Instance.RAPutProfile(ksSchemaSection, index.ToString, "", sIniFileG)
			oSchemaAktiv = Nothing
			oDruckschemata.Remove(sAlt)
			If SchemaLastUsed_Get() = sAlt Then
				SchemaLastUsed_Set(String.Empty)
			End If
			' The stored maximum drops only when the highest ID is deleted. With IDs 1 to 5,
			' deleting 5 stores 4, while deleting 3 keeps 5 and leaves a gap.
			If GetMaxUsedIndex() = index Then
				SpeicherMaxIndex(index - 1)
			End If
		End If
		Return bResult
	End Function

	Public Function ExistiertSchema(ByVal sBezeichnung As String) As Boolean
		Return (GetSchemaFromName(sBezeichnung) IsNot Nothing)
	End Function

	''' <summary>
	''' New IDs continue above the stored maximum, so a stored 7 gives 8, even if lower numbers
	''' are free.
	''' </summary>
	Public Function GetNewIndexForNewSchema() As Integer
		Return GetMaxUsedIndex() + 1
	End Function

	Public Overloads Function NeuesSchema(ByVal oSchema As DruckSchema) As Boolean
		Dim bOK As Boolean = True
		Dim index As Integer = oSchema.ID
		' Schemes are keyed by their name, as FuelleListe lists them and LoescheSchema removes them, so a
		' second scheme of the same name makes Add throw; that is traced, False is returned and nothing is
		' written.
		Dim sKey As String = oSchema.GetValue(DSchemawerte.Name, False)
		Try
			oDruckschemata.Add(sKey, oSchema)
		Catch ex As Exception
			If oXPTrace.RADebugFlag(XPtraceSysDebug.XPME_TVP_USR3) Then
				oXPTrace.Monitor("NeuesSchema", ex.Message)
			End If
			bOK = False
		End Try
		If bOK Then
			oSchemaAktiv = oSchema
			SpeichereSchema(False)
			' The maximum is only ever raised here, never lowered.
			If index > GetMaxUsedIndex() Then
				SpeicherMaxIndex(index)
			End If
		End If
		Return bOK
	End Function

	Public Sub SchemaSpeichernMF(ByVal sBezeichnung As String)
		Try
			If bIstVerwalter Then
				Helper.ZeigeRAMsgBox("Verwalterrechte: speichere übrige Druckschemen", False, "Schnittstelle MS Word")
				Dim iNumBks As Integer = oDruckschemata.Count
				Dim i As Integer
				' The stored last index is the scheme count minus one. With 5 schemes, 4 is
				' stored and key 5 is cleared if it holds a value.
				iNumBks -= 1
				RARuntime.Instance.RAPutProfile(ksSchemaSection, ksSchemaKey_LastIndex, iNumBks.ToString, sIniFileG)
				For i = 1 To iNumBks
				Next i
				If RARuntime.Instance.RAGetProfile(ksSchemaSection, (iNumBks + 1).ToString, "", sIniFileG).Length > 0 Then
					'delete last key, only if something available
					Call RARuntime.Instance.RAPutProfile(ksSchemaSection, (iNumBks + 1).ToString, "", sIniFileG)
				End If

				'immer lokaler Eintrag in Druckschemata
				RARuntime.Instance.RAPutProfile(ksSchemaSection, ksSchemaKey_LastUsed, sBezeichnung, sIniFileL)
			Else
				Helper.NewHinweis("Ohne Verwalter-Recht wird lediglich das" & vbNewLine & "individuelle Druckschema gespeichert!", "SelvolioDat.st.Hinweis", "")
			End If

			Helper.ZeigeRAMsgBox("Speichere individuelles Druckschema", False, "Schnittstelle MS Word")
		Catch ex As Exception
		End Try

	End Sub

	Private Function DruckSchemaZuBK(ByVal bkn As String) As String
		'Rückgabe Name des neuen Druckschemas für sBKNummer
		Dim sRes As String = Nothing
		Dim sBKs As String = String.Empty
		Dim varBKs1 As String()
		Dim varBKs2 As String()
		Dim intI As Integer
		If Not String.IsNullOrEmpty(bkn) Then
			sBKs = RARuntime.Instance.RAGetProfile("Abschrift", "DruckschemaBKsNeu", "", sIniFileL)
			' The expected format is "bk:name|bk:name". The first entry whose BK matches wins,
			' and Nothing is returned when none does.
			If Not String.IsNullOrEmpty(sBKs) AndAlso sBKs.Length > 2 Then
				varBKs1 = Split(sBKs, "|")
				For intI = 0 To varBKs1.Length - 1
					varBKs2 = Split(varBKs1(intI), ":")
					If varBKs2(0).Equals(bkn) Then
						sRes = varBKs2(1)
						Exit For
					End If
				Next 'intI
			End If
		End If
		Return sRes
	End Function

	''' <summary>
	''' With no stored entry, the individual scheme counts as last used.
	''' </summary>
	Private Function SchemaLastUsed_Get() As String
		Return RARuntime.Instance.RAGetProfile(ksSchemaSection, ksSchemaKey_LastUsed, ksSchemaIndividuell, sIniFileL)
	End Function

	Public Sub SchemaLastUsed_Set(ByVal sBezeichnung As String)
		Call RARuntime.Instance.RAPutProfile(ksSchemaSection, ksSchemaKey_LastUsed, sBezeichnung, sIniFileL)
	End Sub

	Private Sub SpeicherMaxIndex(ByVal iAnzahl As Integer)
		Call RARuntime.Instance.RAPutProfile(ksSchemaSection, ksSchemaKey_LastIndex, iAnzahl.ToString, sIniFileG)
	End Sub

	Private Function GetMaxUsedIndex() As Integer
		Return CInt(Val(RARuntime.Instance.RAGetProfile(ksSchemaSection, ksSchemaKey_LastIndex, "0", sIniFileG)))
	End Function

	Private Function GetSchemaFromName(ByVal sBezeichnung As String) As DruckSchema
		For Each oSchema As DruckSchema In oDruckschemata.Values
			If oSchema.GetValue(DSchemawerte.Name, False) = sBezeichnung Then Return oSchema
		Next
		Return Nothing
	End Function

	''' <summary>
	''' The individual scheme may always be changed, the shared ones only by an administrator.
	''' </summary>
	Public Function CanChangeValues() As Boolean
		If oSchemaAktiv Is Nothing Then Return False
		Return bIstVerwalter OrElse oSchemaAktiv.GetValue(DSchemawerte.Name, False) = ksSchemaIndividuell
	End Function

	''' <summary>
	''' Only an administrator deletes or renames, and never the individual scheme.
	''' </summary>
	Public Function CanDeleteOrRename() As Boolean
		If oSchemaAktiv Is Nothing Then Return False
		Return bIstVerwalter AndAlso oSchemaAktiv.GetValue(DSchemawerte.Name, False) <> ksSchemaIndividuell
	End Function

End Class
End Namespace
