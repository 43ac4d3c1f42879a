' Writes a TextViewSave record of a document and its file status, but only when the cached
' LogEnabled check passes. LogEnabled is computed on first read and kept in a shared field: it
' needs setting entry 283 to contain MK625 and a TextViewSave whose CanSave is True. Copy and save
' errors go to ProcessLogger rather than being thrown.
Imports galvolin.bu.dms.Data.DataSources
Imports galvolin.common.ramain
Imports galvolin.common.out.Logging
Imports rm.Textview.Data

Namespace Data
	Friend Class TextViewLogger

		Private Shared _LogEnabled As Boolean?
		Public Shared ReadOnly Property LogEnabled As Boolean
			Get
				' Computed only once. Later changes to the setting or to CanSave are not seen for
				' the life of the process.
				If _LogEnabled Is Nothing Then
					If RARuntime.Instance.RADat(283).Contains("MK625") Then
						Using tv As New TextViewSave()
							If tv.CanSave Then
								_LogEnabled = True
							Else
								_LogEnabled = False
							End If
						End Using
					Else
						_LogEnabled = False
					End If
				End If
				Return _LogEnabled
			End Get
		End Property

		Public Shared Sub Log(ds As DMSDocumentDataSourceBase, doc As DMSDocumentFields, status As TextViewFileStatus)
			If Not Tools.IstInEntwicklung("MK625") AndAlso doc.IsQuelleDDOrText Then
			End If

			If LogEnabled Then
				Using tv As New TextViewSave()
					Dim data As New TextViewData()
					' A failed copy is not fatal. The error is logged, an empty program falls back
					' to TextViewAufrufer.Excludiert, and the record is still saved.
					If Not data.CopyValues(doc) Then
						If Not String.IsNullOrWhiteSpace(data.LastError) Then ProcessLogger.LogError(data.LastError)
						If String.IsNullOrEmpty(data.Programm) Then Call data.SetProgramm(TextViewAufrufer.Excludiert)
					End If
					data.SetDateistatus(status)
					' When Tools.IstInEntwicklung("MK625") is true and the file lies in the
					' archive, the record is stored without its path.
					If Tools.IstInEntwicklung("MK625") AndAlso ds.IstImArchiv(doc.Dateiname) Then
						data.DateinameMitPfad = String.Empty
					End If
					If Not tv.Save(data) Then
						If Not String.IsNullOrWhiteSpace(data.LastError) Then ProcessLogger.LogError(data.LastError)
					End If
				End Using
			End If
		End Sub

	End Class

End Namespace
