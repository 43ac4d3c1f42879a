' Opens or creates an Access database file and issues DDL through a clsFunktionenAccess_SQL held
' in clsAccess. AendereDatenbank or NeueDatenbank must return True before any other method, since
' only they assign clsAccess. beenden ends that connection. A new database is copied from the
' template "mdb\leer.mdb" under the data path rather than created empty.
Imports galvolin.common.ramain

Public Class clsFunktionenMDB
	Private clsAccess As clsFunktionenAccess_SQL

	Public Function AendereDatenbank(ByVal dbNameundPfad As String, Optional ByVal sPasswort As String = "") As Boolean
		' RAFileExist returning 0 means the file is missing; the user is told and nothing is
		' opened.
		If RARuntime.Instance.RAFileExist(dbNameundPfad) = 0 Then
			MsgBox("Datenbank " & dbNameundPfad & " existiert nicht ", MsgBoxStyle.Information, "Ändern Datenbank")
			Return False
		End If
		clsAccess = New clsFunktionenAccess_SQL(dbNameundPfad, sPasswort)
		Return True
	End Function

	''' <summary>
	''' Each member maps to a Jet SQL column type in FieldErstellen; adID becomes an identity
	''' column.
	''' </summary>
	Public Enum eDatentypen
		adByte = 0
		adSmallint
		adInt
		adDate
		adText
		adCurrency
		adBoolean
		adID
	End Enum

	Public Function NeueDatenbank(ByVal dbNameundPfad As String, Optional ByVal sPasswort As String = "") As Boolean
		Dim sQuellDatenbank As String

		If RARuntime.Instance.RAFileExist(dbNameundPfad) <> 0 Then
			MsgBox("Datenbank " & dbNameundPfad & " existiert bereits ", MsgBoxStyle.Information, "Anlegen Datenbank")
			Return False
		End If
		' Creation refuses to overwrite, then needs the template file to exist before copying.
		sQuellDatenbank = modMain_akten.RemoveTagFromString(RARuntime.Instance.RAPlatz.sDatPath) & "\mdb\leer.mdb"
		If RARuntime.Instance.RAFileExist(sQuellDatenbank) = 0 Then
			MsgBox("Datenbank " & sQuellDatenbank & " nicht gefunden ", MsgBoxStyle.Information, "Anlegen Datenbank")
			Return False
		End If
		Try
			Microsoft.VisualBasic.FileCopy(sQuellDatenbank, dbNameundPfad)
		Catch ex As Exception
			MsgBox(ex.Message, MsgBoxStyle.Information, "Kopieren Datenbank")
			Return False
		End Try

		' The fresh copy is opened without a password, then a password is set only when a
		' non-empty one was passed.
		clsAccess = New clsFunktionenAccess_SQL(dbNameundPfad)
		If sPasswort.Length > 0 Then
			clsAccess.Execute_Command("ALTER DATABASE PASSWORD " & sPasswort & " NULL;")
		End If
		Return True
	End Function

	Public Sub beenden()
		clsAccess.beenden()
	End Sub

	Public Function TabelleErstellen(ByVal sTabellenname As String) As Boolean
		clsAccess.Execute_Command("create table " & sTabellenname, False)
		Return True
	End Function
	Public Function IndexErstellen(ByVal sTabellenname As String, ByVal sFeldname As String, Optional ByVal bUnique As Boolean = True, Optional ByVal bPrimary As Boolean = False) As Boolean
		' The index name is IX_ followed by table and field, e.g. table Akten and field Nr give
		' IX_AktenNr. The UNIQUE and primary clauses depend on the flags.
		clsAccess.Execute_Command("CREATE" & If(bUnique, " UNIQUE", "") & " INDEX IX_" & sTabellenname & sFeldname &
																" ON " & sTabellenname & "(" & sFeldname & ")" & If(bPrimary, " with primary ", ""), False)
	End Function
	Public Function FieldErstellen(ByVal sTabellenname As String, ByVal sFeldname As String, ByVal eFeldType As eDatentypen, Optional ByVal iFeldlänge As Integer = 0, Optional ByVal bOhneFehlermeldung As Boolean = False) As Boolean
		Dim sType As String = ""
		Select Case eFeldType
			Case eDatentypen.adByte
				sType = "byte"
			Case eDatentypen.adSmallint
				sType = "smallint"
			Case eDatentypen.adInt
				sType = "int"
			Case eDatentypen.adID
				sType = "identity (1,1)"

			Case eDatentypen.adBoolean
				sType = "bit"
			Case eDatentypen.adDate
				sType = "datetime"
			Case eDatentypen.adCurrency
				sType = "money"
			Case eDatentypen.adText
				' The length comes from iFeldlänge, whose default 0 yields "text(0)".
				sType = "text(" & iFeldlänge.ToString & ")"
		End Select


		Return clsAccess.Execute_Command("ALTER TABLE " & sTabellenname & " ADD " & sFeldname & " " & sType, bOhneFehlermeldung)
	End Function

	Public Function Command_ausführen(ByVal lsSql As String, Optional ByVal bOhneFehlermeldung As Boolean = False) As Boolean
		Return clsAccess.Execute_Command(lsSql, bOhneFehlermeldung)
	End Function
End Class
