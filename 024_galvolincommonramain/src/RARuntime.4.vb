' Runtime helpers for a partial class, covering five areas: creating the program's directory tree
' under the pool and data paths, and reading numbered "dat" parameters either through
' pclsPublic.DatDollar_intern or straight from fixed 20-byte records in a datum file. It also
' converts dates, numbers and DM/Euro amounts, decodes strings produced by a matching encoder, and
' checks whether the second accounting module is active. The directory and parameter methods share
' the mvarsPoolPath, mvarsDatPath and mvarlBenutzerNr fields, so per-user folders and per-user
' datum files follow the current user number. The Euro/DM conversions share
' Umrechnungskurs_Euro_DM, which stays zero until the first conversion call loads it from dat(243)
' through RAErmittleUmrechnungssatz.
Imports System.Xml
Imports System.Xml.XPath
Imports System.Text
Imports System.IO
Imports System.ComponentModel.Composition

Imports galvolin.common.contracts
Imports galvolin.wsadapter

Partial Public NotInheritable Class RARuntime

  ' für RADecodier - Begin
  ' für RADecodier - Ende

  ' für Euro-Umrechnungskurse

  ' lokale Const/Var/Objekte der Klasse
  ' -----------------------------------

Public Function RACreateDefaultPath() As Boolean

  ' Alle benötigten Pfade anlegen.
  Dim bCreatePathError As Boolean
  Dim sDatPathRAM, sLocPathRA, sPoolPathRAM As String

  Trace(XPtraceSysDebug.Enter, "RACreateDefaultPath")

  ' Both bases get a trailing backslash, so the relative names below can be appended directly;
  ' local logs go to an "ra" folder on the local install drive.
  sDatPathRAM = RAAddBackSlash(mvarsDatPath)
  sLocPathRA = RAAddBackSlash(gsLocalInstallDrive) & "ra\"

  sPoolPathRAM = RAAddBackSlash(mvarsPoolPath)

  ' Every RACreatePath result is checked but none stops the sequence, so one failing folder still
  ' lets all later folders be attempted; the flag only turns the final result to False.
  bCreatePathError = False
  If 0 <> RACreatePath(sPoolPathRAM & "nam") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "namg") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "namm") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "pr") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "adr") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "adr\Bank") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "adr\Bank\Xml") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "adr\AnSp") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "adr\AnSp\nam") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "adr\Auskunft\Supercheck") Then bCreatePathError = True

  ' These two folders are built with Path.Combine instead of string concatenation, so they do not
  ' rely on sPoolPathRAM's trailing backslash.
  If 0 <> RACreatePath(System.IO.Path.Combine(mvarsPoolPath, "adr", "desync")) Then bCreatePathError = True 'GVD-74279: Ordner für die Datensynchronisation
  If 0 <> RACreatePath(System.IO.Path.Combine(mvarsPoolPath, "adr", "his")) Then bCreatePathError = True 'GVD-77471: History-Ordner zu Adressen-PK

  If 0 <> RACreatePath(sPoolPathRAM & "adr\zi") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "zvt") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "akt") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "mas") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "mb_save") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "zeit") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "pr\Opliste") Then bCreatePathError = True

  If 0 <> RACreatePath(sPoolPathRAM & "bilanz\save") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "bilanz\auszug") Then bCreatePathError = True

  If 0 <> RACreatePath(sPoolPathRAM & "datev") Then bCreatePathError = True
  ' Pfade für die Steuer aufnehmen
  If 0 <> RACreatePath(sPoolPathRAM & "dispodat") Then bCreatePathError = True          ' RIT-76158: Verzeichnis für die Disponierung generieren
  If 0 <> RACreatePath(sPoolPathRAM & "zahldat") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "steuer\save") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "steuer\auszug") Then bCreatePathError = True
  ' Per-user folders embed the current user number, e.g. user 7 gets "steuer\tmp\7", "D7" and
  ' "benutzer\7".
  If 0 <> RACreatePath(sPoolPathRAM & "steuer\tmp\" & CStr(mvarlBenutzerNr)) Then bCreatePathError = True

  ' andere Pfade aus RApath'x.ini; erfolgt durch die Installation
  If 0 <> RACreatePath(sPoolPathRAM & "Standard") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "Vollzug\Urkunden\Original") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "Vollzug\Mas") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "Vollzug\Text") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "Text") Then bCreatePathError = True

  If 0 <> RACreatePath(sDatPathRAM & "ar") Then bCreatePathError = True
  If 0 <> RACreatePath(sDatPathRAM & "ar\export") Then bCreatePathError = True

  If 0 <> RACreatePath(sPoolPathRAM & "txautok") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "D") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "D" & CStr(mvarlBenutzerNr)) Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "TVNotiz") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "kalender\gt\ndx") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "gehalt") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "memo") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "ims\mdb") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "ims\frm") Then bCreatePathError = True

  If 0 <> RACreatePath(sPoolPathRAM & "sb") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "notiz") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "formular\grafik") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "benutzer\" & CStr(mvarlBenutzerNr)) Then bCreatePathError = True

  If 0 <> RACreatePath(sPoolPathRAM & "ZV.EXT\PROTOK.OLL") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "ZV.EXT\ADRESSEN") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "ZV.EXT\DATEN") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "ZV.EXT\DRUCK.DAT") Then bCreatePathError = True

  If 0 <> RACreatePath(sPoolPathRAM & "ZVT") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "ZVTNEU") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "winlog") Then bCreatePathError = True
  If 0 <> RACreatePath(sPoolPathRAM & "rasich") Then bCreatePathError = True


  ' Equal data and pool paths, compared case-insensitively, mark a single-user installation, which
  ' needs the extra folders below.
  If LCase(mvarsDatPath) = LCase(mvarsPoolPath) Then

    Dim sDatPathRA_SBS As String

    ' Single-User-Installation; hier viel mehr Verzeichnisschichten anlegen! ---------

    ' Verzeichnis e-fach
    sDatPathRA_SBS = sDatPathRAM & "e-fach"
    If 0 <> RACreatePath(sDatPathRA_SBS) Then bCreatePathError = True
    sDatPathRA_SBS = RAAddBackSlash(sDatPathRA_SBS)
    ' sDatPathRA_SBS was re-terminated with a backslash on the previous line, so "_data" lands
    ' inside "e-fach".
    If 0 <> RACreatePath(sDatPathRA_SBS & "_data") Then bCreatePathError = True
    Dim l1 As Integer
    For l1 = 0 To 99
      If 0 <> RACreatePath(sDatPathRA_SBS & mcsNULLNULL) Then bCreatePathError = True
    Next l1

    If 0 <> RACreatePath(sPoolPathRAM & "email") Then bCreatePathError = True
    If 0 <> RACreatePath(sDatPathRAM & "Goadr\Bank") Then bCreatePathError = True

    ' The return value of this call is ignored, so a failing log folder never affects
    ' RACreateDefaultPath's result; the same holds for the local log folder further down.
    If InStr(dat(667), "C") > 0 Then
      RACreatePath(sDatPathRAM & "logfiles")
    End If

    If 0 <> RACreatePath(sDatPathRAM & "prot") Then bCreatePathError = True
    If 0 <> RACreatePath(sPoolPathRAM & "zuinst\ebook") Then bCreatePathError = True
  End If

  ' The AppData folders are only created when gsAppDataRAPath is non-empty; the user path is
  ' assumed to be set alongside it.
  If Len(gsAppDataRAPath) > 0 Then
    If 0 <> RACreatePath(gsAppDataRAPath) Then bCreatePathError = True
    If 0 <> RACreatePath(gsAppDataRABenutzerPath) Then bCreatePathError = True
  End If

  ' Def. der Protokolle auf C:\Raise\*7
  If InStr(dat(667), "C") = 0 Then
    ' This runs only when dat(667) lacks "C", so logs go either under the data path (single-user
    ' branch) or under the local install drive, never both from this method.
    RACreatePath(sLocPathRA & "logfiles")
  End If


  ' True only when every checked RACreatePath call returned 0.
  RACreateDefaultPath = Not bCreatePathError

  Trace(XPtraceSysDebug.Leave, "RACreateDefaultPath", RACreateDefaultPath)

End Function

''' <summary>
''' Creates a directory one level at a time, checking each level before creating it. It returns 0 on
''' success or when RADirExist already reports the path, and a negative code otherwise.
''' </summary>
Public Function RACreatePath(ByVal sPath As String) As Integer

  ' einen Pfad ggfs. anlegen
  Trace(XPtraceSysDebug.Enter, "RACreatePath", My.Resources.str121, sPath)

  Dim lReturn As Integer = 0
  Dim sNewPath As String = Nothing
  Dim bIsUNCFormat As Boolean
  Dim lLoop As Integer
  Dim lFirstPathElement As Integer
  Dim sRealPath As String
  Dim asSplitPath() As String

  ' Returns 0 without doing anything when RADirExist gives a non-zero result. Codes: -1 wildcard
  ' in path, -2 drive not found, -4 neither UNC nor "X:\" (or Mono's "/") form, -5 error while creating, -6 UNC
  ' path without a folder below the share.
  If 0 = RADirExist(sPath) Then
    ' Wildcards are rejected before any file-system access.
    If InStr(sPath, "*") > 0 Or InStr(sPath, "?") > 0 Then
      lReturn = -1
    Else
      ' prüfen, ob UNC-Format
      If InStr(sPath, csUNCPATHID) = 1 Then bIsUNCFormat = True Else bIsUNCFormat = False

      ' Only three forms are accepted: UNC (csUNCPATHID at position 1), drive-letter form with
      ' ":\" at position 2, or a path starting with "/".
      If bIsUNCFormat Or InStr(sPath, ":\") = 2 Or sPath.StartsWith("/") Then

        ' The first two characters are kept unchanged so a leading UNC prefix survives; any
        ' further csUNCPATHID occurrences in the rest collapse to a single backslash before
        ' splitting.
        sRealPath = Left(sPath, 2) & pclsPublic.RemoveBackSlash(Replace(Mid(sPath, 3), csUNCPATHID, "\"))

        ' From here until On Error GoTo 0, any runtime error in splitting or creating jumps to
        ' RACreatePathex instead of propagating to the caller.
        On Error GoTo RACreatePathex
        Err.Clear()

        ' den Pfad zerlegen, um u.a. festzustellen, ob der angegebene Server ansprechbar ist
        asSplitPath = Split(sRealPath, "\")

        ' For UNC paths, the root is rebuilt from csUNCPATHID plus split elements 2 and 3.
        ' Creation then starts at element 4, so at least five elements are required.
        If bIsUNCFormat Then
          sNewPath = csUNCPATHID
          If UBound(asSplitPath) > 3 Then
            For lLoop = 2 To 3
              sNewPath = sNewPath & asSplitPath(lLoop) & "\"
            Next lLoop
            lFirstPathElement = 4
          Else
            lReturn = -6
          End If

        Else
          ' die Angaben unterstellen einen lokalen Pfad
          ' überprüfen, ob das vordere Element (z.B. C:) gefunden wird!
          sNewPath = asSplitPath(0)
          ' For the local form, the first element (e.g. "C:") must already exist as a directory;
          ' otherwise nothing is created and -2 is returned.
          If System.IO.Directory.Exists(sNewPath) Then
            sNewPath = sNewPath & "\"
            lFirstPathElement = 1
          Else
            lReturn = -2
          End If
        End If

        If lReturn = 0 Then
          ' Each iteration appends one element and creates it if missing. For example, "C:\a\b"
          ' with only "C:\a" existing checks "C:\a" and then creates "C:\a\b".
          For lLoop = lFirstPathElement To UBound(asSplitPath)

            sNewPath = sNewPath & asSplitPath(lLoop)

            If Not System.IO.Directory.Exists(sNewPath) Then
              System.IO.Directory.CreateDirectory(sNewPath)
            End If

            sNewPath = sNewPath & "\"

          Next lLoop
        End If

        On Error GoTo 0

      Else
        lReturn = -4
      End If

    End If

  End If


  Trace(XPtraceSysDebug.Leave, "RACreatePath", My.Resources.str121, CStr(lReturn), "", "")

  RACreatePath = lReturn
  Exit Function

RACreatePathex:

  If Err.Number = 58 And InStr(LCase(mvarsPoolPath), "jura") > 0 And Erl = 4300 Then
    lReturn = 0
  Else

    Dim sErrMeldung As String = "Fehler: " & CStr(Err.Number) & vbCr & Err.Description & vbCr & "Zeile: " & CStr(Erl) & vbCr & "Parameter: " & sPath & vbCr & "Verzeichnis: " & sNewPath

    ' VB error 70 (permission denied) only shows a message box when mvarbDebugMessages is set; all
    ' other errors always show one.
    If Err.Number <> 70 Or mvarbDebugMessages Then
      MsgBox(sErrMeldung, vbCritical, "RAMainNet.RARuntime." & My.Resources.str121)
    End If

    ' Any error reported through the handler yields -5, and the partially built sNewPath is logged
    ' for diagnosis.
    lReturn = -5
  End If

  Trace(XPtraceSysDebug.Exception, My.Resources.str121, CStr(lReturn), sNewPath, CStr(Err.Number), CStr(Erl))

  RACreatePath = lReturn

End Function

Public Function RADatDollar(ByVal parameterNumber As Integer) As String
  Dim result As String = String.Empty

  Trace(XPtraceSysDebug.Enter, "RADatDollar", parameterNumber, "", "", "")

  ' The status code from DatDollar_intern only reaches the trace, so callers that need to
  ' distinguish failure from an empty value should use RADatDollarEx.
  Dim nCode As Integer = pclsPublic.DatDollar_intern(parameterNumber, result)

  Trace(XPtraceSysDebug.Leave, "RADatDollar", nCode, result)

  Return result
End Function

''' <summary>
''' Reads parameter parameterNumber directly from a datum file in the data path, as a 20-byte record
''' decoded with code page 850 and trimmed. A missing file or any read error yields "".
''' </summary>
Public Function RADatDollarDatPath(ByVal parameterNumber As Integer) As String
  Dim filePath As String
  Dim art As String = String.Empty

  Trace(XPtraceSysDebug.Enter, "RADatDollarDatPath", parameterNumber)

  ' User-specific parameters are read from a file prefixed with the user number, e.g. user 12
  ' reads "12datum" instead of the shared "datum".
  If IsLocalUserParameter(parameterNumber) Then
    art = CStr(mvarlBenutzerNr)

  Else
    'for some really special parameters we do search in the local users datum file
    Select Case parameterNumber
      ' Parameter 47 is the only special case: it switches to the user's own file only when the
      ' shared parameter 108 holds "100" or "101".
      Case 47
        'bei dat[47] prüfen, ob nicht User = Adm! Fall '100' oder '101' trifft nur für Adm zu!
        Dim sUserInDat108 As String = RADatDollar(108)
        If sUserInDat108 = "100" OrElse sUserInDat108 = "101" Then
          art = CStr(mvarlBenutzerNr)
        End If
    End Select
  End If

  filePath = mvarsDatPath & "\" & art & "datum"

  RADatDollarDatPath = ""

  If Not RAFileExist(filePath) Then
    Trace(XPtraceSysDebug.Leave, "RADatDollarDatPath", filePath & " fehlt")
    pclsPublic.TryMonitorInLogFile("RADatDollarDatPath", filePath & " fehlt")

  Else

    Try
      Using oFileStream As New FileStream(filePath, FileMode.OpenOrCreate, FileAccess.Read, FileShare.Read)
        Using objWriter As BinaryReader = New BinaryReader(oFileStream)

          Dim fChar(20) As Byte

          ' Records are 1-based and 20 bytes wide, so parameter 3 starts at byte offset 40.
          objWriter.BaseStream.Position = ((parameterNumber - 1) * 20)
          If oFileStream.Length >= 20 Then
            If objWriter.BaseStream.CanRead Then
              fChar = objWriter.ReadBytes(20)
            End If

            ' Code page 850 is used for decoding so bytes above 127 map to the characters the
            ' datum file was written with.
            RADatDollarDatPath = System.Text.Encoding.GetEncoding(850).GetString(fChar).Trim()
          End If

        End Using
      End Using

    Catch ex As Exception
      Trace(XPtraceSysDebug.Exception, "RADatDollarDatPath", ex.Message)
      pclsPublic.TryMonitorInLogFile("RADatDollarDatPath", ex.Message)
    End Try

    Trace(XPtraceSysDebug.Leave, "RADatDollarDatPath", parameterNumber, RADatDollarDatPath)
  End If
End Function


''' <summary>
''' Like RADatDollar, but it returns DatDollar_intern's status code and passes the value out through
''' the ByRef parameter.
''' </summary>
Public Function RADatDollarEx(ByVal parameterNumber As Integer, ByRef parameter As String) As Integer
  Trace(XPtraceSysDebug.Enter, "RADatDollarEx", parameterNumber)

  Dim nCode As Integer = pclsPublic.DatDollar_intern(parameterNumber, parameter)

  Trace(XPtraceSysDebug.Leave, "RADatDollarEx", nCode, parameter)

  Return nCode
End Function

''' <summary>
''' These three overloads only fill in defaults (current user, empty pool path, undefined scope) and
''' forward to the five-argument version.
''' </summary>
Public Function RADatDollarEx(ByVal parameterNumber As Integer, ByRef parameter As String, ByVal poolPath As String) As Integer
  Return RADatDollarEx(parameterNumber, parameter, poolPath, mvarlBenutzerNr)
End Function

Public Function RADatDollarEx(ByVal parameterNumber As Integer, ByRef parameter As String, ByVal userNumber As Integer) As Integer
  Return RADatDollarEx(parameterNumber, parameter, String.Empty, userNumber)
End Function

Public Function RADatDollarEx(ByVal parameterNumber As Integer, ByRef parameter As String, ByVal poolPath As String, ByVal userNumber As Integer) As Integer
  Return RADatDollarEx(parameterNumber, parameter, poolPath, userNumber, ParameterScope.ps_Undefined)
End Function

Public Function RADatDollarEx(ByVal parameterNumber As Integer, ByRef parameter As String, ByVal poolPath As String, ByVal userNumber As Integer, ByVal scope As ParameterScope) As Integer
  Dim userPathExist As Boolean = False

  ' Nothing is treated as an empty pool path, which means "use the default location" further down.
  If poolPath Is Nothing Then
    poolPath = String.Empty
  End If

  ' User numbers outside 1..250, including 0 from callers that do not know the user, fall back to
  ' the current user.
  If userNumber < 1 OrElse userNumber > 250 Then
    userNumber = mvarlBenutzerNr
  End If

  'we can not trace out the parameter value
  Trace(XPtraceSysDebug.Info, "RADatDollarEx_1", parameterNumber.ToString(), poolPath, userNumber.ToString() & ", " & scope.ToString)

  'check for correct userPath
  If poolPath.Length > 0 Then

    Try
      userPathExist = Directory.Exists(poolPath)
      Trace("RADatDollarEx_1", "Directory.Exists", poolPath, userPathExist.ToString())

    Catch ex As Exception
      Trace(XPtraceSysDebug.Exception, "RADatDollarEx_1", "Directory.Exists", poolPath, ex.Message)
    End Try

  End If

  Dim nCode As Integer

  ' A non-empty pool path must exist as a directory; otherwise the lookup is skipped and -10 is
  ' returned, leaving parameter unchanged.
  If userPathExist OrElse poolPath.Length = 0 Then
    nCode = pclsPublic.DatDollar_intern(parameterNumber, parameter, poolPath, userNumber, scope)

  Else
    '-10 stands for wrong user path
    nCode = -10
  End If

  Trace(XPtraceSysDebug.Leave, "RADatDollarEx_1", nCode.ToString(), parameter)
  Return nCode
End Function

''' <summary>
''' Turns a "dd.mm.yy" string into the number yymmdd, e.g. "24.12.99" gives 991224; characters 3 and
''' 6 are never read.
''' </summary>
Public Function RADateToVAL(ByVal d As String) As Integer
  RADateToVAL = Val(Right$(d, 2) & Mid$(d, 4, 2) & Left$(d, 2))
End Function

''' <summary>
''' Like RADateToVAL but with a four-digit year. Two-digit years below 40 go to the 2000s, so
''' "01.02.05" gives 20050201 and "01.02.85" gives 19850201.
''' </summary>
Public Function RADateToVAL2000(ByVal d As String) As Integer
  Dim d0 As String = Right$(d, 2) & Mid$(d, 4, 2) & Left$(d, 2)

  ' When RAIsDatum rejects the input, no century is prefixed and the plain yymmdd value is
  ' returned.
  If RAIsDatum(d) Then
    ' OK, check then whether AD2000-compatible!

    If Val(Right$(d, 2)) < 40 Then
      d0 = "20" & d0
    Else
      d0 = "19" & d0
    End If
  End If

  RADateToVAL2000 = Val(d0)
End Function

Public Function RAdDM_aus_Euro(ByVal dBetragEuro As Double) As Double
  ' The rate is loaded lazily: zero means it has not been read from dat(243) yet.
  If Umrechnungskurs_Euro_DM = 0 Then RAErmittleUmrechnungssatz()

  ' aktuellen Umrechnungskurs holen und anwenden, dabei auf 2 Nachk.stellen runden
  Dim dBetragDM As Double = dBetragEuro * Umrechnungskurs_Euro_DM
  RARund(dBetragDM)

  RAdDM_aus_Euro = dBetragDM
End Function

''' <summary>
''' Decoding works as follows. The last character, minus &amp;H20, must equal the total length; the
''' first character, minus &amp;H21, gives the starting key. Each three-character group of the body
''' is then passed to Val with mcsHEXID in front, and an offset is subtracted from the result. When
''' the input fails the length check, "" is returned.
''' </summary>
Public Function RADecodier(ByVal sText As String) As String
  ' decodiert eine zuvor mit Codieren verkodierte Zeichenkette sText

  Trace(XPtraceSysDebug.Info, "RADecodier Start", My.Resources.str127)

  Dim sReturn As String = ""
  Dim lKey, lZ, i As Integer
  Dim lLength As Integer = sText.Length

  If lLength > 1 Then ' kein Leerstring
    If Asc(Right$(sText, 1)) - &H20 = lLength Then 'Plausibilityset
      lKey = Asc(Left$(sText, 1)) - &H21
      sText = Mid$(sText, 2, (lLength - 2))
      i = 1

      ' A trailing group shorter than three characters is ignored.
      While sText.Length > 2
        ' The offset is i squared plus &H21 plus the current key, plus &H100 on odd group numbers;
        ' i counts groups from 1.
        lZ = Val(mcsHEXID & Left$(sText, 3)) - (i ^ 2 + &H21 + lKey + (i Mod 2) * &H100)
        ' Only results in 0..255 become characters, and each accepted character becomes the key
        ' for the next group. Out-of-range groups are dropped silently and keep the previous key.
        If lZ >= &H0 And lZ < &H100 Then
          sReturn = sReturn & Chr(lZ)
          lKey = lZ
        End If
        sText = Mid$(sText, 4)
        i = i + 1
      End While
    End If
  End If


  Trace(XPtraceSysDebug.Leave, "RADecodier End", My.Resources.str127)

  RADecodier = sReturn
End Function

Public Function RAdEuro_aus_DM(ByVal dBetragDM As Double) As Double
  If Umrechnungskurs_Euro_DM = 0 Then RAErmittleUmrechnungssatz()

  ' This guard prevents a division by zero if the rate still reads zero after the lazy load.
  If Umrechnungskurs_Euro_DM = 0 Then
    RAdEuro_aus_DM = 0
  Else
    ' aktuellen Umrechnungskurs holen und anwenden, dabei auf 2 Nachk.stellen runden
    Dim dBetragEuro As Double = dBetragDM / Umrechnungskurs_Euro_DM
    RARund(dBetragEuro)

    RAdEuro_aus_DM = dBetragEuro
  End If
End Function

Public Sub RADM(ByRef z As Double, ByRef i As Integer, ByRef pps As String, ByRef zx As String)
  ' Zahl als String ausgeben mit DM (zwei Nachkommastellen)
  ' Z : auszugebende Zahl
  ' i : gewünschte Streckenlänge
  ' pps : alter Ausgabestring
  ' zx : neuer Ausgabestring

  RARund(z, zx)
  ' Right-aligns to width i by left-padding with spaces; a longer string is cut from the left. The
  ' same alignment is repeated after RAZahl reformats the text, and " DM" is appended outside the
  ' width.
  zx = Right$(Space$(50) & zx, i)
  zx = RAZahl(zx)
  zx = Right$(Space$(50) & zx, i) & " DM"
End Sub

Public Function RADMark(ByVal z As Double) As String
  RADMark = RARunde(z) & " DM"
End Function

Public Function RADMGebühr(ByVal z As Double) As String
  RADMGebühr = RARundGebühr(z) & " DM"
End Function

''' <summary>
''' Takes an amount either from sTxt (when non-empty) or from x. Art selects the outputs: any value
''' other than 2 reformats sTxt, and any value other than 1 writes the integer part into x and
''' spells its digits into sText.
''' </summary>
Public Sub RADMWandel(ByRef x As Object, ByRef sTxt As String, ByRef sText As String, ByRef Art As Integer)
  ' bei der Eingabe der Bearbeitungsgebühr eine DM - Eingabe übernehmen und
  ' in EURO wandeln

  '  x    : zu wandelnden Betrag
  '  sTxt : wieviel Fehler (Vorkomma-Stellen; es können nachher höchstens gefordertewert - 1 sein!)

  Dim Len1 As Integer
  Dim y As Double
  Dim vBetrag As Object

  ' With an empty sTxt, y is never assigned, so the Art branch below always turns sTxt into
  ' "0,00".
  If Len(sTxt) = 0 Then
    vBetrag = x
  Else
    y = Val(sTxt)
    RARund(y, sTxt)
    sTxt = Space(10) + RAZahlr(sTxt)
    vBetrag = Val(sTxt)
  End If

  If Art <> 2 Then
    sTxt = RAZahl(sTxt)
    sTxt = Trim(sTxt)
    If y = 0 Then sTxt = "0,00"
  End If

  If Art <> 1 Then

    ' Only the integer part is spelled out, e.g. 305.7 becomes x = 305 and sText =
    ' "**drei-null-fünf**".
    x = Int(CDbl(vBetrag))

    Dim sText0 As String = Trim(Str(x))

    sText = Nothing
    For Len1 = 1 To Len(sText0)
      Select Case CInt(Val(Mid$(sText0, Len1, 1)))
        Case 1
          sText = sText & "eins"
        Case 2
          sText = sText & "zwei"
        Case 3
          sText = sText & "drei"
        Case 4
          sText = sText & "vier"
        Case 5
          sText = sText & "fünf"
        Case 6
          sText = sText & "sechs"
        Case 7
          sText = sText & "sieben"
        Case 8
          sText = sText & "acht"
        Case 9
          sText = sText & "neun"
        Case 0
          sText = sText + "null"
      End Select
      If Len1 < Len(sText0) Then sText = sText + "-"
    Next Len1
    ' The two asterisks on each side frame the spelled-out digits.
    sText = New String("*"c, 2) + sText + New String("*"c, 2)
  End If
End Sub

''' <summary>
''' Wraps text to lines of at most lAnzZeichen characters, preferring breaks after a space;
''' lAnzZeichen must be at least 1 for the Mid$ calls. Example: "ab cd ef" at width 4 gives "ab ",
''' "cd " and "ef", joined by vbCrLf.
''' </summary>
Public Function RAEinfügenUmbruch(ByVal sText As String, ByVal lAnzZeichen As Integer) As String
  ' word_wrap

  Dim sNewText As String = String.Empty
  Dim lLenPos As Integer

  Trace("RAEinfügenUmbruch")

  Do While Len(sText) <> 0
    ' When the character exactly at the width is a space, the line is cut there and keeps that
    ' space.
    If Len(sText) >= lAnzZeichen AndAlso Asc(Mid$(sText, lAnzZeichen, 1)) = 32 Then
      sNewText = sNewText & Mid$(sText, 1, lAnzZeichen) & vbCrLf
      sText = Mid$(sText, lAnzZeichen + 1)
    Else
      If Len(sText) > lAnzZeichen Then
        ' Otherwise the search goes backwards for the last space within the width, pumping UI
        ' messages on each step.
        For lLenPos = lAnzZeichen To 1 Step -1
          If Mid$(sText, lLenPos, 1) = " " Then Exit For
          System.Windows.Forms.Application.DoEvents()
        Next
        ' kein Leerzeichen gefunden: Wort hart umbrechen
        If lLenPos < 1 Then lLenPos = lAnzZeichen
        ' When the loop ends without finding a space, lLenPos is 0 and was reset to the full
        ' width, so the word is cut hard.
        sNewText = sNewText & Mid$(sText, 1, lLenPos) & vbCrLf
      Else
        ' The final piece is appended without a trailing line break.
        lLenPos = Len(sText)
        sNewText = sNewText & Mid$(sText, 1, lLenPos)
      End If
      sText = Mid$(sText, lLenPos + 1)
    End If
  Loop

  RAEinfügenUmbruch = sNewText

End Function

''' <summary>
''' Normalises a numeric string in place: uppercase E is removed, while e, D, d and comma become
''' dots, e.g. "12,50" becomes "12.50".
''' </summary>
Public Sub RAEmil(ByRef s As String)

  Trace("RAEmil", s)

  s = Replace(s, "E", vbNullString)
  s = Replace(s, "e", ".")
  s = Replace(s, "D", ".")
  s = Replace(s, "d", ".")
  s = Replace(s, ",", ".")

End Sub

''' <summary>
''' Reads the DM-per-Euro rate from dat(243) into Umrechnungskurs_Euro_DM, so after this call the
''' rate is always positive.
''' </summary>
Public Sub RAErmittleUmrechnungssatz()
  ' aktuellen Umrechnungsfaktor ermitteln im Format 'X,99999'

  Dim dUmrechnungskurs As Double = 0
  Dim sUmrechnungskurs As String = String.Empty

  sUmrechnungskurs = dat(243)

  ' A value with dots but no comma is rewritten to commas before parsing, e.g. "1.95583" becomes
  ' "1,95583".
  If sUmrechnungskurs.Contains(".") AndAlso Not sUmrechnungskurs.Contains(",") Then
    sUmrechnungskurs = sUmrechnungskurs.Replace(".", ",") ' Umwandlung, um auch englischen Ländereinstellungen gerecht zu werden
  End If

  ' TryParse uses the current culture, so the comma form parses as a decimal separator under
  ' German settings.
  If Not Double.TryParse(sUmrechnungskurs, dUmrechnungskurs) Then
    dUmrechnungskurs = 0     ' Dummywert
  End If

  ' Unparseable, zero or negative values fall back to 1.95583.
  If dUmrechnungskurs <= 0 Then
    dUmrechnungskurs = 1.95583  ' Defaultwert
  End If

  Umrechnungskurs_Euro_DM = dUmrechnungskurs
End Sub

''' <summary>
''' Splits the customer-number parameter into its parts, resetting all outputs first. Success (True)
''' requires a "/" in the remaining text.
''' </summary>
Public Function RAErzeuge_KdNr(ByVal sDAT199 As String, ByRef sKundenNummer As String, ByRef sWINPlaetze As String, ByRef lKundenNummer As Integer, ByRef lKundenJahrgang As Integer) As Boolean
  ' aus einer Kundennummer praegen
  ' beruht auf Auswertung der Kundennummer, die in einem. dat als dat$(199) vorliegt

  Dim bRetVal As Boolean = False

  sKundenNummer = ""
  sWINPlaetze = ""
  lKundenJahrgang = 0
  lKundenNummer = 0

  ' also SysNr und Kundennummer extrahieren
  If Len(sDAT199) Then
    Dim lKdNrPos As Integer

    RASplitABC(sDAT199, sWINPlaetze, "\")  ' zuvor steht das RA-Sys, danach die Kundennummer
    sKundenNummer = sDAT199

    lKdNrPos = InStr(sDAT199, "/")
    ' The number before "/" goes through RAEVal, and the two characters after it give the purchase
    ' year. For example, "12345/98" gives 12345 and 1998.
    If lKdNrPos > 0 Then
      ' errechne die Kundennummer und das Initial-Kaufdatum --

      lKundenNummer = RAEVal(Left(sDAT199, lKdNrPos - 1))
      lKundenJahrgang = RAEVal(Mid(sDAT199, lKdNrPos + 1, 2))

      ' Two-digit years below 70 are placed in the 2000s, so "/05" gives 2005.
      If lKundenJahrgang < 70 Then
        lKundenJahrgang += 2000
      Else
        lKundenJahrgang += 1900
      End If

      bRetVal = True
    End If
  End If

  Return bRetVal
End Function

''' <summary>
''' Converts a string to Single through Val after neutralising characters that Val would otherwise
''' read as type or radix markers or exponents.
''' </summary>
Public Function RAEVal(ByVal s As String) As Single
  ' wandelt eine Zahl aus einem String in eine Zahl als Single
  ' Beispiel: sNummer = "1.234,56"; dNummer = RAEVal (sNummer)

  Trace("RAEVal", s)

  ' &, %, E, e, D, d and < are replaced by "x", so Val stops reading at that point.
  s = Replace(s, "&", "x")
  s = Replace(s, "%", "x")
  s = Replace(s, "E", "x")
  s = Replace(s, "e", "x")
  s = Replace(s, "D", "x")
  s = Replace(s, "d", "x")
  ' Commas become dots because Val only accepts the dot as decimal separator; Val also stops at
  ' the first character it cannot read.
  s = Replace(s, ",", ".")
  s = Replace(s, "<", "x")

  Try
    Return Val(s)
  Catch ex As Exception
    Throw New ArgumentOutOfRangeException("Could not convert " & s.ToString() & " into a single value.")
  End Try

End Function

''' <summary>
''' Returns True only when three conditions hold: the licence check passes, dat(156) contains "H",
''' and dat(173) lacks "Q" unless the caller bypasses that check. In every other case the function
''' returns its default False.
''' </summary>
Public Function RAFibu_Zwei_aktiv(ByVal bOhnePruefungParameter173 As Boolean) As Boolean
  ' Prüfen der Berechtigung bei dat(106), ob der Bearbeiterlizensiert ist und
  ' dat(156) muss "H" sein

  If (InStr(dat(106), "B") > 0 And mvarlLizenz2001 = 0) Or (RAb_ModulIstLizenziert(42) And mvarlLizenz2001 > 0) Then
    ' The licence test on the previous statement uses non-short-circuit And/Or, so
    ' RAb_ModulIstLizenziert(42) is evaluated every time. The branch taken depends on
    ' mvarlLizenz2001 being zero or positive.
    If InStr(dat(156), "H") > 0 Then
      If InStr(dat(173), "Q") = 0 Or bOhnePruefungParameter173 Then
        RAFibu_Zwei_aktiv = True
      Else
        ' When the module is switched off via "Q", the user sees a message unless
        ' RAbFibu_Zwei_ohne_Meldung suppresses it; the result is False either way.
        If Not RAbFibu_Zwei_ohne_Meldung Then
          RAMsgBoxEx("Achtung! Finanzbuchhaltung II zz. für diesen Arbeitsplatz abgeschaltet!", MsgBoxStyle.Information, msRAFibu_Zwei_Ausrufer)
        End If
      End If
    End If
  End If
End Function


End Class
