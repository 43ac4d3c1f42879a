' Routines for the document store, drive checks and address parsing. bSaveFileInEAkte fills a
' DMSDocument from loosely typed arguments and reports errors through a classic On Error handler.
' CheckEloDrive tests the path in parameter 264 with the Windows GetDriveType call. The two street
' helpers share one regular expression that splits a street line into name and house-number
' groups.
#Region "Imports"

Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports galvolin.ra.routines
Imports galvolin.bu.dms.Data
Imports galvolin.common.algor
Imports galvolin.bu.dms.ui
Imports galvolin.bu.dms
Imports galvolin.common.ramain
Imports galvolin.stm
Imports System.Text.RegularExpressions

#End Region

Module modHRA

#Region "WindowsAPI"
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hWnd As Int32, ByVal lpOperation As String, ByVal lpFile As String, ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Int32) As Int32
#End Region

#Region "Windows Konstanten"
    ''' <summary>
    ''' Returns one of the DRIVE_ codes below for a root path; CheckEloDrive accepts only the fixed,
    ''' removable and remote codes.
    ''' </summary>
    Private Declare Function GetDriveType Lib "kernel32" Alias "GetDriveTypeA" (ByVal nDrive As String) As Int32

    Private Const DRIVE_REMOVABLE As Int16 = 2
    Private Const DRIVE_FIXED As Int16 = 3
    Private Const DRIVE_REMOTE As Int16 = 4
    Private Const DRIVE_CDROM As Int16 = 5
    Private Const DRIVE_RAMDISK As Int16 = 6
#End Region

#Region "Allgemeine Konstanten"
    Public Const M_CSFEHLER As String = "Fehler: "
    Private Const S_OK As Int32 = 0
#End Region

#Region "Fehlermeldungen"

#End Region

#Region "Dateijugendamt"

    ''' <summary>
    ''' Appends the decimal value of each of the 16 GUID bytes with no separator, so the result is
    ''' 16 to 48 digits long; for example, bytes 7 and 200 give 7200.
    ''' </summary>
    Public Function NewGUID() As String

        Dim guid = System.Guid.NewGuid

        Dim bytes = guid.ToByteArray

        Dim sRet = ""

        For Each b As Byte In bytes

            sRet &= b.ToString()

        Next b

        Return sRet

    End Function

    ''' <summary>
    ''' The untyped arguments are converted with CInt and CStr, so a non-numeric file number raises
    ''' an error that is handled at Fehler. Without an error the function returns its default of 0.
    ''' </summary>
    Public Function bSaveFileInEAkte(ByRef sAktenNummer, ByRef sAbsenderEmpfaenger, ByRef sKommentar, ByRef sAktenSB, ByRef sFileName) As Int32

        Dim clsRAKeys As New RAclsRAKeys
        Dim DMSDokument As DMSDocument

        On Error GoTo Fehler

        DMSDokument = New DMSDocument()

        DMSDokument.Akte.Nummer = CInt(sAktenNummer)
        DMSDokument.AbsenderEmpfaenger = CStr(sAbsenderEmpfaenger)
        DMSDokument.Bemerkung = CStr(sKommentar)
        DMSDokument.Sachbearbeiter = CStr(sAktenSB)
        ' Falls back to ?? when the current user has no dictation mark.
        DMSDokument.Diktatzeichen = CStr(IIf(Len(RARuntime.Instance.RABenutzer.sDiktatzeichen) > 0, RARuntime.Instance.RABenutzer.sDiktatzeichen, "??"))
        DMSDokument.Dateiname = CStr(sFileName)
        DMSDokument.Quelle = 0


Ende:

        On Error GoTo 0

        Exit Function

Fehler:

        bSaveFileInEAkte = Err.Number

        If clsRAKeys.RADebugMessages = True Then
            Dim Zeile As String
            Zeile = M_CSFEHLER
            ' Negative error numbers are padded and cut to eight hex digits, so -1 becomes
            ' FFFFFFFF; positive numbers stay decimal.
            If Err.Number < 0 Then
                Zeile = Zeile & Microsoft.VisualBasic.Right(New String("0", 8) & Hex(Err.Number), 8)
            Else
                Zeile = Zeile & CStr(Err.Number)
            End If
            Zeile = Zeile & vbCr & Err.Description
            MsgBox(Zeile, MsgBoxStyle.Information, "Speichern in E-Akte")
        End If

        ' Resume Ende clears the error state and leaves through the normal exit.
        Resume Ende

    End Function

    Public Function CheckEloDrive() As Integer

        Dim path = Trim(RARuntime.Instance.RADat(264))

        If path = "" Then

            CheckEloDrive = 0

        Else

            ' Appending a backslash and then collapsing doubled ones leaves exactly one trailing
            ' backslash: D: becomes D:\, and D:\ becomes D:\\ and then D:\ again.
            path = path & "\"

            path = Replace(path, "\\", "\")

            ' The placeholder ?:\ counts as usable without asking the system.
            If path = "?:\" Then

                CheckEloDrive = 1

            Else

                Dim driveType As Int32 = GetDriveType(path)

                If driveType = DRIVE_FIXED OrElse driveType = DRIVE_REMOVABLE OrElse driveType = DRIVE_REMOTE Then

                    CheckEloDrive = 1

                Else

                    CheckEloDrive = 0

                End If

            End If

        End If

    End Function


#End Region
    Public Sub InitRAMain()

        RARuntime.Instance.RARefresh()
        RARuntime.Instance.RAReadPlatz_Benutzerini()

        Dim rarhp = New RAclsRAKeys()

        rarhp.RAMainApp = (System.Reflection.Assembly.GetExecutingAssembly())

        rarhp.RAsAufrufer = "32EHR"

    End Sub

    ''' <summary>
    ''' Example: Hauptstraße 12a-14b gives 12a-14b and Ringweg 7 gives 7. The hyphen is added only
    ''' when the first part is non-empty and a second number or letter exists; text that does not
    ''' start with a letter gives an empty string.
    ''' </summary>
    Public Function GetHausNummer(sStrasse As String) As String

        Dim reMatch = SplitStrasseWithRegEx(sStrasse)
        If reMatch.Success Then
            Dim s = New StringBuilder()
            s.Append(reMatch.Groups("nra").Value.Trim)
            s.Append(reMatch.Groups("zusatza").Value.Trim)
            If Not String.IsNullOrEmpty(s.ToString) AndAlso (Not String.IsNullOrEmpty(reMatch.Groups("nrb").Value) Or
                Not String.IsNullOrEmpty(reMatch.Groups("zusatzb").Value)) Then
                s.Append("-")
                s.Append(reMatch.Groups("nrb").Value.Trim)
                s.Append(reMatch.Groups("zusatzb").Value.Trim)
            End If

            Return s.ToString()

        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' For Hauptstraße 12a-14b this returns Hauptstraße; when the pattern does not match, the input
    ''' is returned unchanged.
    ''' </summary>
    Public Function GetStrasseOhneHausnummer(sStrasse As String) As String

        Dim reMatch = SplitStrasseWithRegEx(sStrasse)
        If reMatch.Success Then

            Return reMatch.Groups("str").Value.Trim()
        End If

        Return sStrasse

    End Function

    Public Function SplitStrasseWithRegEx(strasse As String) As Match

        ' str takes letters, umlauts, ß, hyphens, dots and spaces up to the first digit, followed
        ' by an optional number and letter, any slashes or hyphens, and a second optional number
        ' and letter. Only the start is anchored, so text after the match is ignored.
        Dim pattern = "^(?<str>([a-zäöüß\-\.\s]+))+\s*(?<zusatz>((?<nra>([0-9]*))\s*(?<zusatza>([a-zäöüß]?))\s*(\/|-)*\s*(?<nrb>([0-9])*)\s*(?<zusatzb>([a-zäöüß]?))))"

        ' IgnoreCase lets the lowercase classes match capitals, and Multiline lets ^ match at any
        ' line start. A Nothing input throws ArgumentNullException.
        Return Regex.Match(strasse, pattern, RegexOptions.IgnoreCase Or RegexOptions.Multiline)

    End Function

End Module
