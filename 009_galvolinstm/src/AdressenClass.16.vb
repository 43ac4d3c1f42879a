' Holds the address component's settings as properties, the flag enums for delivery channels and
' encryption, a routine that records address references, a salutation lookup and two helpers that
' push address changes to the OMK client service. Most setters only store a field, but several set
' up or clear shared state. Setting bAlleBankenLesen opens or closes the shared bank recordset,
' and setting OrtsnetzKennzahlEntfernen loads or drops the area-code table. The SQL access object
' is built lazily from AdressDLL_NeuerDatenPath, and later path changes are passed on to it. Two
' small classes at the end each carry eight address lines, one as strings and one as
' StringBuilders.
Option Explicit On
Imports ADODB
Imports System.Text
Imports galvolin.common
Imports galvolin.common.xptrace
Imports galvolin.common.ramain
Imports galvolin.common.rautils

Imports System.Collections.Generic
Imports System.Math
Imports galvolin.crm

Partial Public Class AdressenClass

#Region " Allgemeine Member "

    ''' <summary>
    ''' Shared switch for reading all banks; its backing field gbAlleBankenLesen lives outside this
    ''' class part.
    ''' </summary>
    Public Property bAlleBankenLesen() As Boolean
        Get
            Return gbAlleBankenLesen
        End Get
        Set(ByVal bValue As Boolean)
            gbAlleBankenLesen = bValue
            ' When turned on, a new recordset is created, passed to BankBeschreibung and only then
            ' opened. Every entry of gbBankDateiGelesen is then reset to False.
            If bValue Then
                gRstBanken = New Recordset
                BankBeschreibung(gRstBanken)
                gRstBanken.Open()
                For ix = 0 To gbBankDateiGelesen.Count - 1
                    gbBankDateiGelesen(ix) = False
                Next
            Else
                If gRstBanken IsNot Nothing Then
                    ' State is a bit mask, so only the open bit is tested; Close is called only
                    ' when that bit is set, and the reference is then dropped either way.
                    If (gRstBanken.State And CInt(ADODB.ObjectStateEnum.adStateOpen)) = CInt(ADODB.ObjectStateEnum.adStateOpen) Then gRstBanken.Close()
                    gRstBanken = Nothing
                End If
            End If
        End Set
    End Property

    Public ReadOnly Property bAnsprechpartner() As Boolean
        Get
            Return gbAnsprechpartner
        End Get
    End Property

    Public Property bAnsprechpartnerBeruecksichtigen() As Boolean
        Get
            Return mbAnsprechpartnerBeruecksichtigen
        End Get
        Set(ByVal bValue As Boolean)
            mbAnsprechpartnerBeruecksichtigen = bValue
        End Set
    End Property

#End Region

#Region " Klasse: AdressDLL Notar"
#Region " Notar DB/Datei "
    Public Property AdressDLL_lNotarnummer() As Integer
        Get
            Return mlNotarnummer
        End Get
        Set(ByVal lValue As Integer)
            mlNotarnummer = lValue
        End Set
    End Property

    Public Property AdressDLL_lPosition() As Integer
        Get
            Return mlPosition
        End Get
        Set(ByVal lValue As Integer)
            mlPosition = lValue
        End Set
    End Property

    ''' <summary>
    ''' The lambda reads AdressDLL_NeuerDatenPath when Value is first used, not when this field is
    ''' created, so a path set before the first access is the one the instance gets.
    ''' </summary>
    Private mMSSQLAdressen As New Lazy(Of MSSQLAdressen)(Function() New MSSQLAdressen(AdressDLL_NeuerDatenPath))
    Private ReadOnly Property MSSQLAddressAccess() As MSSQLAdressen
        Get
            Return mMSSQLAdressen.Value
        End Get
    End Property

    Public Property AdressDLL_NeuerDatenPath() As String
        Get
            Return msNeuerDatenPath
        End Get
        Set(ByVal sValue As String)
            ' Only a real change is handled. If the lazy instance already exists,
            ' EnsureSameAlternatePoolPath brings it in line with the new path. If it does not
            ' exist yet, nothing more is needed, because the new path is read when it is created.
            If sValue <> msNeuerDatenPath Then
                msNeuerDatenPath = sValue
                If mMSSQLAdressen.IsValueCreated Then
                    EnsureSameAlternatePoolPath(MSSQLAddressAccess)
                End If
            End If
        End Set
    End Property

    Public Property AdressDLL_PathFürLeseAdrAll() As String
        Get
            Return m_AdressDLL_PathFürLeseAdrAll
        End Get
        Set(ByVal value As String)
            m_AdressDLL_PathFürLeseAdrAll = value
        End Set
    End Property

    Public Property AdressDLL_Schreibe_NamDatei_Schnell() As Boolean
        Get
            Return mbSchnellesSchreiben
        End Get
        Set(ByVal bValue As Boolean)
            mbSchnellesSchreiben = bValue
        End Set
    End Property

    Public Property AdressDLL_sNotarPath() As String
        Get
            Return msNotarPath
        End Get
        Set(ByVal sValue As String)
            msNotarPath = sValue
        End Set
    End Property

    Public Property AdressDLL_bNotarAdrSpeichern() As Boolean
        Get
            AdressDLL_bNotarAdrSpeichern = mbNotarAdrSpeichern
        End Get
        Set(ByVal bValue As Boolean)
            mbNotarAdrSpeichern = bValue
        End Set
    End Property

    Public Property AdressDLL_KeinAustausch() As Boolean
        Get
            Return mbKeineAustausch
        End Get
        Set(ByVal bValue As Boolean)
            mbKeineAustausch = bValue
        End Set
    End Property

    Public Property AdressDLL_KeineDatenPools() As Boolean
        Get
            Return mbAdressDLL_KeineDatenPools
        End Get
        Set(ByVal bValue As Boolean)
            mbAdressDLL_KeineDatenPools = bValue
        End Set
    End Property

    Public Property AdressDLL_bVertretterlisteOhneFenster() As Boolean
        Get
            AdressDLL_bVertretterlisteOhneFenster = mbVertretterlisteOhneFenster
        End Get
        Set(ByVal bValue As Boolean)
            mbVertretterlisteOhneFenster = bValue
        End Set
    End Property

    Public Property AdressDLL_bVertretterlisteNurGrößer1Vertreter() As Boolean
        Get
            Dim ret As Boolean = mbVertretterlisteNurGrößer1Vertreter
            Return ret
        End Get
        Set(ByVal bValue As Boolean)
            mbVertretterlisteNurGrößer1Vertreter = bValue
        End Set
    End Property

    Public Property AdressDLL_UpDateTelManMobilAlt() As String
        Get
            Return msUpDateTelManMobilalt
        End Get
        Set(ByVal sValue As String)
            msUpDateTelManMobilalt = sValue
        End Set
    End Property

    Public Property AdressDLL_UpDateTelManMobilNeu() As String
        Get
            Return msUpDateTelManMobilneu
        End Get
        Set(ByVal sValue As String)
            msUpDateTelManMobilneu = sValue
        End Set
    End Property

    ''' <summary>
    ''' Write-only switch; it stores into mbKonvertierung, which this class part never reads back.
    ''' </summary>
    Public WriteOnly Property bKonvertierungSQLToFile() As Boolean
        Set(ByVal mbValue As Boolean)
            mbKonvertierung = mbValue
        End Set
    End Property

    Public Property AdressDLLDebugMode() As Boolean
        Get
            Return mbDebugMode
        End Get
        Set(ByVal bValue As Boolean)
            ' If the runtime setting RADat(268) contains "DEBUG", InStr returns a position greater
            ' than zero and debug mode is forced on whatever value is assigned. Otherwise the
            ' assigned value sets both mbDebugMode and DebugMessages.
            If InStr(RARuntime.Instance.RADat(268), "DEBUG") > 0 Then
                mbDebugMode = True
                DebugMessages = True
            Else
                mbDebugMode = bValue
                DebugMessages = bValue
            End If
        End Set
    End Property

    Public Property OrtsnetzKennzahlEntfernen As Boolean
        Get
            Return _OrtsnetzKennzahlEntfernen
        End Get
        Set(value As Boolean)
            _OrtsnetzKennzahlEntfernen = value
            ' Turning this on creates a new CPLZFunctions each time and keeps its Vorwahlen.
            ' Turning it off drops the table so it can be released.
            If _OrtsnetzKennzahlEntfernen Then
                Dim CControl = New CPLZFunctions
                _OrtsnetzKennzahlen = CControl.Vorwahlen
            Else
                If _OrtsnetzKennzahlen IsNot Nothing Then
                    _OrtsnetzKennzahlen = Nothing
                End If
            End If
        End Set
    End Property
#End Region
#End Region

    ''' <summary>
    ''' Signature for handlers that receive the VB error object of a failed address operation.
    ''' </summary>
    Public Delegate Sub AdressenErrorEventHandler(ByVal Feher As ErrObject)

    ''' <summary>
    ''' Each channel is its own power of two, so several channels can be combined with Or and tested
    ''' with And. For example, e-mail plus beA is 8 Or 256 = 264. The RAADRIND_ names are aliases
    ''' that share values with the channels above, so they add no new bits.
    ''' </summary>
    Public Enum RAADRZUSTELLUNG As Integer
        RAADRZUSTELLUNG_KEINE_VORGABE = 0
        RAADRZUSTELLUNG_TELEFON = 1
        RAADRZUSTELLUNG_MOBILTELEFON = 2
        RAADRZUSTELLUNG_TELEFAX = 4
        RAADRZUSTELLUNG_E_MAIL = 8
        RAADRZUSTELLUNG_RA_E_POST = 16
        RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT = 32
        RAADRZUSTELLUNG_WEB_AKTE = 64
        RAADRZUSTELLUNG_E_BRIEF_UNVERSCHLUESSELT = 128
        RAADRZUSTELLUNG_BEA = 256
        RAADRZUSTELLUNG_RMO_VS = 512
        RAADRZUSTELLUNG_E_MAIL_GO_MANDANTEN_APP = 1024
        RAADRZUSTELLUNG_GO_APP = 2048
        RAADRZUSTELLUNG_E_MAIL_ALTERNATIV = 4096
        RAADRZUSTELLUNG_OFFICE_APP = 8192
        RAADRZUSTELLUNG_E_MANDATENAKTE = 16384
        RAADRZUSTELLUNG_APP_AKTE = 32768
        RAADRZUSTELLUNG_OMA_APP = 65536
        RAADRZUSTELLUNG_DICTANET_APP = 131072
        RAADRZUSTELLUNG_MEIN_RECHT_APP = 262144
        RAADRIND_EMAIL_CLI = RAADRZUSTELLUNG_E_MAIL
        RAADRIND_EBRIEF_ENC = RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT
        RAADRIND_WEB = RAADRZUSTELLUNG_WEB_AKTE
        RAADRIND_EBRIEF_CLI = RAADRZUSTELLUNG_E_BRIEF_UNVERSCHLUESSELT
        RAADRIND_BEA = RAADRZUSTELLUNG_BEA
        RAADRIND_MANAPP = RAADRZUSTELLUNG_E_MAIL_GO_MANDANTEN_APP
        RAADRIND_RAAPP = RAADRZUSTELLUNG_GO_APP
    End Enum

    ''' <summary>
    ''' Encryption modes as bit values 0, 1, 2 and 4. The later names are aliases with the same four
    ''' values, so a value stored under one name matches under the others.
    ''' </summary>
    Public Enum RMADRZUSTELLUNGSVERSCHLUESSELUNG As Integer
        RMADR_KEINE_VERSCHLUESSELUNG = 0
        RMADR_STANDARDVERSCHLUESSELUNG = 1
        RMADR_PASSWORTVERSCHLUESSELUNG = 2
        RMADR_ADOBE_PASSWORTVERSCHLUESSELUNG = 4
        RAZUSTELLUNGVERSCHLUESSELUNG_OHNE = RMADR_KEINE_VERSCHLUESSELUNG
        RAZUSTELLUNGVERSCHLUESSELUNG_DEFSTD = RMADR_STANDARDVERSCHLUESSELUNG
        RAZUSTELLUNGVERSCHLUESSELUNG_INDIV = RMADR_PASSWORTVERSCHLUESSELUNG
        RAZUSTELLUNGVERSCHLUESSELUNG_ADOBE = RMADR_ADOBE_PASSWORTVERSCHLUESSELUNG
        rZustellungsverschluesselung_keine = RMADR_KEINE_VERSCHLUESSELUNG
        ' The same values under the names the e-dispatch (Selvolio.Central.EVersand.CommunicationChannel) reads.
        RMAVSZ_NONE = RMADR_KEINE_VERSCHLUESSELUNG
        RMAVSZ_RMOK2 = RMADR_STANDARDVERSCHLUESSELUNG
        RMAVSZ_USERPASS = RMADR_PASSWORTVERSCHLUESSELUNG
        RMAVSZ_QRC = RMADR_ADOBE_PASSWORTVERSCHLUESSELUNG
    End Enum

    ''' <summary>The bits of RAADRZUSTELLUNG under the names of the channel settings.</summary>
    Public Enum RMADRZUSTELLUNG As Integer
        rZustellung_SendAnEMail = RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL
        rZustellung_ElektronischerBrief = RAADRZUSTELLUNG.RAADRZUSTELLUNG_RA_E_POST
        rZustellung_ElektronischerBriefVerschluesseln = RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_BRIEF_VERSCHLUESSELT
        rZustellung_SendAnWebAkte = RAADRZUSTELLUNG.RAADRZUSTELLUNG_WEB_AKTE
        rZustellung_SendAnGoApp = RAADRZUSTELLUNG.RAADRZUSTELLUNG_E_MAIL_GO_MANDANTEN_APP
        rZustellung_SendAnGerichtsApp = RAADRZUSTELLUNG.RAADRZUSTELLUNG_GO_APP
    End Enum

    ''' <summary>
    ''' Private selector of the address stores: main addresses, court locations, notary addresses
    ''' and temporary addresses.
    ''' </summary>
    Private Enum WelcheAdressen As Integer
        Adressen = 0
        Gerichtsort = 1
        Notaradressen = 2
        TemporaereAdressen = 3
    End Enum


    ''' <summary>
    ''' Records references from one address (lAdressNr) to a comma-separated list of other address
    ''' numbers, optionally prefixed with "A". Returns True when the list is empty or every Add
    ''' succeeds. A failing Add makes the result False but the loop still goes on. A runtime error
    ''' shows a message box and returns False.
    ''' </summary>
    Public Function AdressbezugSchreiben(ByVal lAdressNr As Long, ByVal sAdressen As String, ByVal lBezugsArt As Long, ByVal sCurrentPath As String, Optional ByVal bDelete As Boolean = False) As Boolean
        Dim sNummer As String
        Dim ix As Integer
        Dim iy As Integer
        Dim vntSplit() As String
        Dim sMeldung As String
        Dim lErrNumber As String
        Dim lErrDescription As String
        Dim lErrSource As String
        Dim bRetVal As Boolean
        Dim oAdressbezug As clsAdressbezug
        Dim bRc As Boolean
        Dim sKapitel As String

        sNummer = ""

        On Error GoTo ErrorHandler

        sNummer = lAdressNr

        bRetVal = True
3100:
        If Len(sAdressen) > 0 Then
3200:
            ' Only one leading "A" is removed; the rest is split on commas, and each part goes
            ' through Val, so a non-numeric part becomes 0.
            If Left(sAdressen, 1) = "A" Then sAdressen = Mid(sAdressen, 2)
3300:
            vntSplit = Split(sAdressen, ",")
3400:
            iy = UBound(vntSplit)
3500:
            ' Split on a non-empty string always gives at least one element, so this branch runs
            ' whenever the list is not empty.
            If iy > -1 Then
3600:
                ' sKapitel names the current step so the error message can tell where the failure
                ' happened; it is cleared once all steps are done.
                sKapitel = "Initialisierung"
3700:
                oAdressbezug = New clsAdressbezug(False)
3710:
                ' The case-insensitive comparison means a path that differs only in letter case
                ' from the pool path leaves NeuerDatenPath unset.
                If LCase(sCurrentPath) <> LCase(RAPLATZ.sPoolPath) Then
3720:
                    sKapitel = "Eigenschaft: NeuerDatenPath"
3730:
                    oAdressbezug.NeuerDatenPath = sCurrentPath
3740:
                End If
3800:
                sKapitel = "Methode: Add"
3900:
                ' The first number is added with the reference type exactly as passed.
                bRc = oAdressbezug.Add(Val(vntSplit(0)), lAdressNr, lBezugsArt, bDelete)
3940:
                If bRc = False Then bRetVal = False
4000:
                If iy > 0 Then
4100:
                    ' Every later number uses type 2 when type 1 was passed. For example,
                    ' "A12,34,56" with type 1 gives Add(12, nr, 1), Add(34, nr, 2) and Add(56, nr,
                    ' 2). Other types are used unchanged for all entries.
                    If lBezugsArt = 1 Then lBezugsArt = 2
4200:
                    For ix = 1 To iy
4300:
                        bRc = oAdressbezug.Add(Val(vntSplit(ix)), lAdressNr, lBezugsArt, bDelete)
4340:
                        If bRc = False Then bRetVal = False
4400:
                    Next
4500:
                End If
4600:
                sKapitel = vbNullString
4700:
            End If
4800:
        End If
4900:
        AdressbezugSchreiben = bRetVal

        Exit Function

ErrorHandler:
        lErrNumber = CStr(Err.Number)
        lErrDescription = Err.Description
        lErrSource = ""
        ' The step name gets the class and library names appended only when a step was recorded,
        ' so an error outside the steps gives a message without that line.
        If Len(sKapitel) > 0 Then sKapitel = vbCrLf & sKapitel & " " & "Klasse: clsAdressbezug" & " " & "DLL: talrevik.business.stammdaten.dll"

        sMeldung = "Fehler: " & lErrNumber _
                   & vbCrLf & lErrDescription _
                   & vbCrLf & lErrSource _
                   & Space(64) & sKapitel

        ' Resume leaves error-handling mode before the message box is shown, and On Error Resume
        ' Next keeps a failing MsgBox from raising again.
        Resume Meldung
Meldung:
        On Error Resume Next
        MsgBox(sMeldung, MsgBoxStyle.Exclamation Or MsgBoxStyle.SystemModal, "Adressbezug schreiben")
        AdressbezugSchreiben = False

        On Error Resume Next
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' Maps a salutation code to its text; codes not handled below, such as "9", give an empty
    ''' string.
    ''' </summary>
    Private Shared Function GetTitle(ByVal sIndex As String) As String
        Dim bHatStern As Boolean = False
        Dim sBuf As String = String.Empty

        ' A setting RADat(193) that starts with "*" replaces the built-in texts for codes 5, 6 and
        ' 7. The text after the star is trimmed and converted with RAToAnsi. For example,
        ' "*Kanzlei" gives "Kanzlei" for all three codes.
        If RARuntime.Instance.RADat(193).IndexOf("*") = 0 Then
            bHatStern = True
            sBuf = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(193).Substring(1).Trim())
        End If

        Select Case sIndex
            Case "1"
                GetTitle = "Herr"
            Case "2"
                GetTitle = "Frau"
            Case "3"
                GetTitle = "Notar"
            Case "4"
                GetTitle = "Firma"
            Case "5"
                If Not bHatStern Then sBuf = "Rechtsanwalt"
                GetTitle = sBuf
            Case "6"
                If Not bHatStern Then
                    ' Without the star override, code 6 depends on RADat(145): if it contains "B"
                    ' the result is "Anwaltskanzlei", otherwise "Rechtsanwälte".
                    If RARuntime.Instance.RADat(145).Contains("B") Then
                        sBuf = "Anwaltskanzlei"
                    Else
                        sBuf = "Rechtsanwälte"
                    End If
                End If
                GetTitle = sBuf
            Case "7"
                If Not bHatStern Then
                    sBuf = "Rechtsanwältin"
                End If
                GetTitle = sBuf
            Case "8"
                ' Code 8 has its own override in RADat(197), handled the same way as the one for
                ' codes 5 to 7, with "Eheleute" as the default.
                If RARuntime.Instance.RADat(197).IndexOf("*") = 0 Then
                    sBuf = RARuntime.Instance.RAToAnsi(RARuntime.Instance.RADat(197).Substring(1).Trim())
                Else
                    sBuf = "Eheleute"
                End If
                GetTitle = sBuf
            Case "10"
                GetTitle = "Notarin"
            Case Else
                GetTitle = String.Empty
        End Select
    End Function


#Region "Address - OMK"
    ''' <summary>
    ''' Removes the address from the OMK client service when that service knows it. The method is
    ''' best-effort: failures are only traced and never reach the caller.
    ''' </summary>
    Private Sub RemoveOMK(ByVal Address As Adresse)
        Dim sSection As String = "RemoveOMK"

        If _RMTrace.RADebugFlag() = True Then
            _RMTrace.Monitor(sSection, "In")
        End If

        Dim iAdrNr As Integer
        ' Nr is text; a non-numeric value becomes 0, and 0 or a negative number skips the service
        ' call entirely.
        If Integer.TryParse(Address.Nr, iAdrNr) = False Then iAdrNr = 0

        If iAdrNr > 0 Then

            ' sMethod follows the step in progress so the trace entry names the call that threw.
            Dim sMethod As String = "GetOmkRun"
            Dim sLibName As String = "LibFactory"
            Dim sDLL As String = "Selvolio.Web.Application.Rmo.dll"

            Try
                ' GetOmkRun may return Nothing; the client is then left alone without an error.
                Dim RunOmkRmo As Selvolio.Web.Application.Rmo.Omk.IRunOmk = Selvolio.Web.Application.Rmo.LibFactory.GetOmkRun()
                If RunOmkRmo IsNot Nothing Then

                    sMethod = "ExistsClient"
                    If RunOmkRmo.ExistsClient(iAdrNr) Then

                        sMethod = "RemoveClient"
                        RunOmkRmo.RemoveClient(iAdrNr)

                    End If

                End If
            Catch ex As Exception
                If _RMTrace.RADebugFlag() = True Then
                    _RMTrace.Monitor(sSection, sMethod, ex.Message, sLibName, sDLL)
                End If
            End Try

        End If

        If _RMTrace.RADebugFlag() = True Then
            _RMTrace.Monitor(sSection, "Out")
        End If
    End Sub
    ''' <summary>
    ''' Same flow as RemoveOMK, except that a known client gets UpdateClient; addresses the service
    ''' does not know are not created here.
    ''' </summary>
    Private Sub UpdateOMK(ByVal Address As Adresse)
        Dim sSection As String = "UpdateOMK"

        If _RMTrace.RADebugFlag() = True Then
            _RMTrace.Monitor(sSection, "In")
        End If

        Dim iAdrNr As Integer
        If Integer.TryParse(Address.Nr, iAdrNr) = False Then iAdrNr = 0

        If iAdrNr > 0 Then

            Dim sMethod As String = "GetOmkRun"
            Dim sLibName As String = "LibFactory"
            Dim sDLL As String = "Selvolio.Web.Application.Rmo.dll"

            Try
                Dim RunOmkRmo As Selvolio.Web.Application.Rmo.Omk.IRunOmk = Selvolio.Web.Application.Rmo.LibFactory.GetOmkRun()
                If RunOmkRmo IsNot Nothing Then

                    sMethod = "ExistsClient"
                    If RunOmkRmo.ExistsClient(iAdrNr) Then

                        sMethod = "UpdateClient"
                        RunOmkRmo.UpdateClient(iAdrNr)

                    End If

                End If
            Catch ex As Exception
                If _RMTrace.RADebugFlag() = True Then
                    _RMTrace.Monitor(sSection, sMethod, ex.Message, sLibName, sDLL)
                End If
            End Try

        End If

        If _RMTrace.RADebugFlag() = True Then
            _RMTrace.Monitor(sSection, "Out")
        End If
    End Sub
#End Region

End Class
'**********************************************************************************************************************'
'**********************************************************************************************************************'

Public Class adredit

    ''' <summary>
    ''' All eight lines start as empty strings, so reading a line before it is set gives "" rather
    ''' than Nothing.
    ''' </summary>
    Private mszeile1 As String = String.Empty
    Private mszeile2 As String = String.Empty
    Private mszeile3 As String = String.Empty
    Private mszeile4 As String = String.Empty
    Private mszeile5 As String = String.Empty
    Private mszeile6 As String = String.Empty
    Private mszeile7 As String = String.Empty
    Private mszeile8 As String = String.Empty

    Public Property zeile1() As String
        Get
            Return mszeile1
        End Get
        Set(ByVal value As String)
            mszeile1 = value
        End Set
    End Property
    Public Property zeile2() As String
        Get
            Return mszeile2
        End Get
        Set(ByVal value As String)
            mszeile2 = value
        End Set
    End Property
    Public Property zeile3() As String
        Get
            Return mszeile3
        End Get
        Set(ByVal value As String)
            mszeile3 = value
        End Set
    End Property
    Public Property zeile4() As String
        Get
            Return mszeile4
        End Get
        Set(ByVal value As String)
            mszeile4 = value
        End Set
    End Property
    Public Property zeile5() As String
        Get
            Return mszeile5
        End Get
        Set(ByVal value As String)
            mszeile5 = value
        End Set
    End Property
    Public Property zeile6() As String
        Get
            Return mszeile6
        End Get
        Set(ByVal value As String)
            mszeile6 = value
        End Set
    End Property

    Public Property zeile7() As String
        Get
            Return mszeile7
        End Get
        Set(ByVal value As String)
            mszeile7 = value
        End Set
    End Property

    Public Property zeile8() As String
        Get
            Return mszeile8
        End Get
        Set(ByVal value As String)
            mszeile8 = value
        End Set
    End Property

End Class
''' <summary>
''' Mutable counterpart of adredit: each line is a public StringBuilder created with the instance,
''' so callers can append to it right away without setting it first.
''' </summary>
Public Class adredit_neu
    Public zeile1 As New StringBuilder
    Public zeile2 As New StringBuilder
    Public zeile3 As New StringBuilder
    Public zeile4 As New StringBuilder
    Public zeile5 As New StringBuilder
    Public zeile6 As New StringBuilder
    Public zeile7 As New StringBuilder
    Public zeile8 As New StringBuilder
End Class
