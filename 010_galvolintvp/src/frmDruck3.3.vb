Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.out.Printer
Imports galvolin.tvp.printword
Partial Public Class frmDruck3
	Inherits System.Windows.Forms.Form

	Public Delegate Sub OnCenterDialogEventHandler( _
			 ByVal sender As Object, _
			 ByVal e As CenterFormEventArgs)

#Region "Enumerationen"

	Public Enum SaveOptions
		none = 0
		EAkte = 1
		Druckdatei = 2
		Text = 4
	End Enum

	Public Enum TV_PrintMode As Short
		TV_PrintMode_Standard = 0
		TV_PrintMode_SelvoLio = 1
	End Enum
#End Region


#Region "subklassen"
	Partial Friend Class clsDruckschemenORG

		Friend Enum KonvertStatus
			Unknown
			conversionNoNeed
			conversionDone
			conversionFailed
		End Enum

		Const ksSchemaSection As String = "Druckschemata"
		Const ksSaveSection As String = "DruckSaveschema"
		Const ksSchemaKey_LastUsed As String = "SchemaAktuell"
		Const ksSchemaKey_LastIndex As String = "Schemazahl"
		Const ksSchemaIndividuell As String = "Individuell"

		Dim oDruckschemata As Dictionary(Of String, DruckSchema)
		Dim oSchemaAktiv As DruckSchema
		Dim sIniFileL As String
		Dim sIniFileG As String
		Dim sDefaultPrinter As String
		Dim oXPTrace As galvolin.common.xptrace.XPTrace
		Dim bStandardModus As Boolean
		Dim bIstVerwalter As Boolean

		Dim oPrinterCache As Dictionary(Of String, PrinterInfo) 'ECR 5089
		Dim dicPrinterDuplex As Dictionary(Of String, Boolean) 'ECR 5089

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
			' Schemes added here are keyed by this fixed prefix plus the ID, so a second scheme
			' with the same ID makes Add throw; that is traced, False is returned and nothing is
			' written.
			Dim sKey As String = "noiyeßShämaa" & index.ToString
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

#Region "Konvertierung"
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
#End Region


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
		Private Function CanChangeValues() As Boolean
			If oSchemaAktiv Is Nothing Then Return False
			Return bIstVerwalter OrElse oSchemaAktiv.GetValue(DSchemawerte.Name, False) = ksSchemaIndividuell
		End Function

		''' <summary>
		''' Only an administrator deletes or renames, and never the individual scheme.
		''' </summary>
		Private Function CanDeleteOrRename() As Boolean
			If oSchemaAktiv Is Nothing Then Return False
			Return bIstVerwalter AndAlso oSchemaAktiv.GetValue(DSchemawerte.Name, False) <> ksSchemaIndividuell
		End Function

		Private Sub PrinterProfilesMitLokalEinstellung(ByVal sPrinterTyp As String, ByVal sDruckschema As String, ByVal PrinterCombo As Control)
			' The profile key is the printer type joined directly to the scheme name.
			Dim sPrinter As String = RARuntime.Instance.RAGetProfile("PrinterProfiles", sPrinterTyp & sDruckschema, String.Empty, sIniFileL)
			If String.IsNullOrEmpty(sPrinter) Then
				PrinterCombo.Text = sDefaultPrinter
				Exit Sub
			End If
			' A saved printer is used only if it is in the printer cache, which
			' GetAvailablePrintersEx fills. Otherwise the default printer is used.
			If oPrinterCache.ContainsKey(sPrinter) Then
				PrinterCombo.Text = sPrinter
				Exit Sub
			End If
			PrinterCombo.Text = sDefaultPrinter
		End Sub

		Private Function IsTrayOK(ByVal oTrays As List(Of Printer.P_Schacht), ByVal sTray As String) As Boolean
			Dim bResult As Boolean = False
			If oTrays IsNot Nothing Then
				For Each oTray As Printer.P_Schacht In oTrays
					If oTray.Schachtname = sTray Then
						bResult = True
						Exit For
					End If
				Next oTray
			End If
			Return bResult
		End Function


		Private Sub SchachtProfilesMitLoKalEinstellung(ByRef sDrucker As String, ByVal sPrinterTyp As String, ByVal sDruckschema As String, ByVal SchachtCombo As Control)
			Dim sSchacht As String = ""
			Dim oSchaechte As List(Of Printer.P_Schacht) = GetAvailableTraysEx(sDrucker)
			sSchacht = RARuntime.Instance.RAGetProfile("PrinterProfiles", sPrinterTyp & sDruckschema, String.Empty, sIniFileL)
			If Not String.IsNullOrEmpty(sSchacht) Then
				' Quotes are removed before the name is compared with the tray names.
				sSchacht = sSchacht.Replace(CStr(Chr(34)), String.Empty)
				If IsTrayOK(oSchaechte, sSchacht) Then
					SchachtCombo.Text = sSchacht
				ElseIf oSchaechte.Count > 0 Then
					SchachtCombo.Text = oSchaechte.Item(0).Schachtname
				Else
					SchachtCombo.Text = String.Empty
				End If
			Else
				If oSchaechte.Count > 0 Then
					SchachtCombo.Text = oSchaechte.Item(0).Schachtname
				Else
					SchachtCombo.Text = String.Empty
				End If
			End If
		End Sub

		''' <summary>
		''' Cache entries start as Nothing, and the PrinterInfo is built on the first tray request
		''' for that printer. An empty cache or an unknown printer shows a message and reads the
		''' trays directly, without caching them.
		''' </summary>
		Public Function GetAvailableTraysEx(ByVal Drucker As String) As List(Of Printer.P_Schacht) 'ECR 5089
			Dim oSchaechte As New List(Of Printer.P_Schacht)
			If oPrinterCache IsNot Nothing AndAlso oPrinterCache.Count > 0 Then
				If oPrinterCache.ContainsKey(Drucker) Then
					'Trays bereitstellen
					If oPrinterCache.Item(Drucker) Is Nothing Then
						If oXPTrace.RADebugFlag() Then
							oXPTrace.Monitor("GetAvailableTraysEx", "lies Schächte")
						End If
						oPrinterCache.Item(Drucker) = New PrinterInfo(Drucker, oXPTrace)
					End If
					oSchaechte = oPrinterCache.Item(Drucker).Trays
				Else
					MsgBox("Drucker wurde noch nicht gelesen!")
					oSchaechte = Printer.GetAvailableTrays(Drucker, bStandardModus)
				End If
			Else
				MsgBox("Druckercache wurde noch nicht gelesen!")
				oSchaechte = Printer.GetAvailableTrays(Drucker, bStandardModus)
			End If
			Return oSchaechte
		End Function

		Public Function GetPrinterIndex(ByVal sPrinter As String) As Integer
			' Returns -1 for an empty name or one not in the printer list.
			Dim iResu As Integer = -1
			If Not String.IsNullOrEmpty(sPrinter) Then
				Dim oDrucker As List(Of String) = GetAvailablePrintersEx()
				For i As Integer = 0 To oDrucker.Count - 1
					If oDrucker.Item(i) = sPrinter Then
						iResu = i
						Exit For
					End If
				Next
			End If
			Return iResu
		End Function

		''' <summary>
		''' Only the first call, or a call while the cache is empty, reads the installed printers.
		''' Later calls return the cached names.
		''' </summary>
		Public Function GetAvailablePrintersEx() As List(Of String) 'ECR 5089
			Dim oDrucker As New List(Of String)
			If oPrinterCache IsNot Nothing AndAlso oPrinterCache.Count > 0 Then
				If oXPTrace.RADebugFlag() Then
					oXPTrace.Monitor("GetAvailablePrintersEx", "aus Cache")
				End If
				oDrucker.AddRange(oPrinterCache.Keys)
			Else
				If oXPTrace.RADebugFlag() Then
					oXPTrace.Monitor("GetAvailablePrintersEx", "lies über out")
				End If
				oDrucker = Printer.GetAvailablePrinters()
				If oPrinterCache Is Nothing Then
					oPrinterCache = New Dictionary(Of String, PrinterInfo)
				End If
				For Each sPrinter As String In oDrucker
					oPrinterCache.Add(sPrinter, Nothing)
				Next
			End If
			Return oDrucker
		End Function

		''' <summary>
		''' An empty name returns False without a lookup. Each result, False included, is cached per
		''' printer name.
		''' </summary>
		Public Function IsDuplex(ByVal sPrintername As String) As Boolean
			Dim bResult As Boolean = False
			If sPrintername.Length > 0 Then
				If dicPrinterDuplex Is Nothing Then
					dicPrinterDuplex = New Dictionary(Of String, Boolean)
					If oXPTrace.RADebugFlag() Then
						oXPTrace.Monitor("IsDuplex", "init + lies duplex")
					End If
					bResult = Printer.IsDuplexPrinter(sPrintername)
					dicPrinterDuplex.Add(sPrintername, bResult)
				Else
					If dicPrinterDuplex.ContainsKey(sPrintername) Then
						If oXPTrace.RADebugFlag() Then
							oXPTrace.Monitor("IsDuplex", "aus Cache")
						End If
						bResult = dicPrinterDuplex.Item(sPrintername)
					Else
						If oXPTrace.RADebugFlag() Then
							oXPTrace.Monitor("IsDuplex", "lies duplex")
						End If
						bResult = Printer.IsDuplexPrinter(sPrintername)
						dicPrinterDuplex.Add(sPrintername, bResult)
					End If
				End If
			End If
			Return bResult
		End Function
	End Class

#End Region

End Class
