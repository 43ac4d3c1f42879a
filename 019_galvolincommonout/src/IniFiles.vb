' Resolves INI file locations and routes profile reads and writes through RARuntime. Two folder
' properties return a 'benutzer' folder inside the data or pool path when a 'datum' file exists
' there; otherwise they derive the folder from the executable path. The 32EloAkt file names built
' from these folders are cached on first use. Every Get and Put wrapper first passes its file name
' through Checkfile. For the shared 32EloAkt file and a section that matches the current user
' number or one of its E-Postfach sections, Checkfile redirects the call to a per-user INI file.
Imports System.IO
Imports galvolin.common.ramain


''' <summary>
''' das erste Mal aufgerufen, startet die Methode RALesePfade
''' Im Init-File RAIPC.INI steht dann:
''' [ZIELVERZEICHNISSE]
''' DatVerzeichnis=z:\download\dat\
''' PoolVerzeichnis=b:\pool\winexe\
''' </summary>
''' <remarks></remarks>
Module IniFiles


	''' <summary>
	''' Resultat dieser Function dient als 1. Parameter für alle Funk ... Ini
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private ReadOnly Property DMSIniPath() As String
		Get
			Dim sPfad As String
			With (RARuntime.Instance).RAPlatz
				' A 'datum' file in the data path marks that path as the base; otherwise 'winexe'
				' in the executable path is swapped for 'benutzer', so ...\winexe\ becomes
				' ...\benutzer\. Replace is case-sensitive, so 'WINEXE' would stay unchanged.
				If System.IO.File.Exists(Path.Combine(.sDatPath, "datum")) Then
					sPfad = Path.Combine(.sDatPath, "benutzer")
				Else
					sPfad = .sExePath.Replace("winexe", "benutzer")
				End If
			End With
			Return sPfad
		End Get
	End Property

	''' <summary>
	''' Resultat dieser Function dient als 1. Parameter für alle Funk ... Ini
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Private ReadOnly Property DMSPoolIniPath() As String
		Get
			With (RARuntime.Instance).RAPlatz
				' Same rule as DMSIniPath, but checked against the pool path.
				If File.Exists(Path.Combine(.sPoolPath, "datum")) Then
					Return Path.Combine(.sPoolPath, "benutzer")
				Else
					Return .sExePath.Replace("winexe", "benutzer")
				End If
			End With
		End Get
	End Property

	''' <summary>
	''' Geben den Standardinipfad+datei zurück,gelasen als Konstante z.B: 32eloakt.ini
	''' </summary>
	Public ReadOnly Property g_sPoolEloAktIni() As String
		Get
			' The static local is filled on the first call, so later changes to the pool path are
			' not picked up.
			Static sEloAktIni1 As String = Nothing
			If sEloAktIni1 Is Nothing Then
				sEloAktIni1 = (Path.Combine(DMSPoolIniPath, "32EloAkt.INI")).ToLower
         sEloAktIni1 += ".neu"
       End If
			Return sEloAktIni1
		End Get
	End Property

   ''' <summary>
   ''' Geben den Standardinipfad+datei zurück,gelasen als Konstante z.B: 32eloakt.ini
   ''' </summary>
   Public ReadOnly Property g_sEloAktIni() As String
     Get
       Static sEloAktIni1 As String = Nothing
       If sEloAktIni1 Is Nothing Then
         ' The name is lower-cased to match Checkfile, which lower-cases the incoming name before
         ' its exact Equals comparison; the '.neu' suffix is part of the compared name.
         sEloAktIni1 = (Path.Combine(DMSIniPath, "32EloAkt.INI")).ToLower
         sEloAktIni1 += ".neu"
       End If
       Return sEloAktIni1
     End Get
   End Property

   'DAMIT Ini verzeichnis normiert wird
   Private Sub Checkfile(ByVal sSection As String, ByRef sFile As String)
     Dim sBenutzer As String = (RARuntime.Instance).RABenutzer.lNummer.ToString
     sFile = sFile.ToLower
     ' Only names equal to one of the two cached paths are redirected; any other file passes
     ' through unchanged.
     If (sFile.Equals(g_sEloAktIni)) Or (sFile.Equals(g_sPoolEloAktIni)) Then
       ' The per-user file always goes under the pool INI folder, even when the match was the
       ' non-pool path.
       Dim sIniPath As String = Path.GetDirectoryName(g_sPoolEloAktIni)
       ' For user 42, the sections '42', 'e-postfachpe_42' and 'e-postfachdok_42' match in any
       ' letter case.
       Select Case sSection.ToLower
         Case sBenutzer
           sFile = GetBenutzerIniName(sIniPath, sBenutzer)
         Case ("E-PostfachPE_" + sBenutzer).ToLower
           sFile = GetBenutzerIniName(sIniPath, sBenutzer)
         Case ("E-PostfachDok_" + sBenutzer).ToLower
           sFile = GetBenutzerIniName(sIniPath, sBenutzer)
       End Select
     End If
   End Sub

	Public Function GetBenutzerIniName(ByVal sIniPath As String, ByVal sBenutzernummer As String) As String
		' {0} appears twice, so user 42 gives <sIniPath>\42\EAkte_B42.INI; an empty or Nothing
		' number falls back to the current user.
		Dim s As String = sIniPath + Path.DirectorySeparatorChar + "{0}" + Path.DirectorySeparatorChar + "EAkte_B{0}.INI"
		If String.IsNullOrEmpty(sBenutzernummer) Then
			Return String.Format(s, (RARuntime.Instance).RABenutzer.lNummer.ToString)
		Else
			Return String.Format(s, sBenutzernummer)
		End If
	End Function

   Public Function RAGetProfileIntegerIntern(ByVal sSection As String, ByVal sEntry As String, ByVal iDefault As Integer, ByVal sIniDatei As String) As Integer
     ' Checkfile takes the file name ByRef and may replace it before the runtime call; the other
     ' wrappers below follow the same order.
     CheckFile(sSection, sIniDatei)
     Return (RARuntime.Instance).RAGetProfileInteger(sSection, sEntry, iDefault, sIniDatei)
   End Function


   Public Function RAGetProfileBooleanIntern(ByVal sSection As String, ByVal sEntry As String, ByVal bDefault As Boolean, ByVal sIniDatei As String) As Boolean
     CheckFile(sSection, sIniDatei)
     Return (RARuntime.Instance).RAGetProfileBoolean(sSection, sEntry, bDefault, sIniDatei)
   End Function


   Public Function RAGetProfileIntern(ByVal sSection As String, ByVal sEntry As String, ByVal sDefault As String, ByVal sIniDatei As String) As String
     CheckFile(sSection, sIniDatei)
     Return (RARuntime.Instance).RAGetProfile(sSection, sEntry, sDefault, sIniDatei)
   End Function


   Public Sub RAPutProfileIntegerIntern(ByVal sSection As String, ByVal sEntry As String, ByVal iInhalt As Integer, ByVal sIniDatei As String)
     CheckFile(sSection, sIniDatei)
     Call (RARuntime.Instance).RAPutProfileInteger(sSection, sEntry, iInhalt, sIniDatei)
   End Sub


   Public Sub RAPutProfileBooleanIntern(ByVal sSection As String, ByVal sEntry As String, ByVal bInhalt As Boolean, ByVal sIniDatei As String)
     CheckFile(sSection, sIniDatei)
     Call (RARuntime.Instance).RAPutProfileBoolean(sSection, sEntry, bInhalt, sIniDatei)
   End Sub


   Public Sub RAPutProfileIntern(ByVal sSection As String, ByVal sEntry As String, ByVal sInhalt As String, ByVal sIniDatei As String)
     CheckFile(sSection, sIniDatei)
     Call (RARuntime.Instance).RAPutProfile(sSection, sEntry, sInhalt, sIniDatei)
   End Sub

 End Module
