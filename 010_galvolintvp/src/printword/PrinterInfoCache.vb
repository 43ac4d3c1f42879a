Imports galvolin.common.ramain
Imports galvolin.common.contracts
Imports galvolin.common.out.Printer

Namespace printword
''' <summary>
''' The printers and their trays for the print dialogs, read once and kept in the dialog's printer cache (ECR 5089).
''' </summary>
Public Class PrinterInfoCache

	Dim oXPTrace As galvolin.common.xptrace.XPTrace
	Dim bStandardModus As Boolean
	Dim oPrinterCache As Dictionary(Of String, PrinterInfo)
	Dim dicPrinterDuplex As Dictionary(Of String, Boolean)

	''' <summary>oCache is the dialog's printer cache; GetAvailablePrintersEx fills it when it is empty.</summary>
	Public Sub New(ByVal oTrace As galvolin.common.xptrace.XPTrace, ByVal bStandard As Boolean, ByVal oCache As Dictionary(Of String, PrinterInfo))
		oXPTrace = oTrace
		bStandardModus = bStandard
		oPrinterCache = oCache
	End Sub

	''' <summary>The index of the default printer in GetAvailablePrintersEx, -1 when it is not listed.</summary>
	Public ReadOnly Property DefaultPrinterIndex As Integer
		Get
			Return GetPrinterIndex(Printer.GetDefaultPrinter())
		End Get
	End Property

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
End Namespace
