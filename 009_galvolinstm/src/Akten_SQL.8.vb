' Creates sub-file (Unterakte) records with the next free running number per year, and sets up the
' class's data access and trace objects in its constructors. The pool constructor first normalizes
' a pool path against the runtime data path before passing it to the data layer. The module adds
' extension helpers on clsAkte that turn DBNull into Nothing and null or padded strings into empty
' or trimmed strings.
Imports System.Data.Common
Imports talrevik.central.database.tier
Imports talrevik.central.global.definitions
Imports talrevik.central.routines
Imports talrevik.central.trace.utility
Imports talrevik.central.user.interface.components
Imports Selvolio.Web.Application.Rmo.Services
Imports Selvolio.Central.Ui.Dialogs
Partial Friend Class Akten_SQL

#Region "private Member"

    Public Delegate Sub StarteJahrgangEventHandler(sStatus As String, lProgressbarMax As Integer)
    Public Delegate Sub ZeigeProgressbarEventHandler(lProgbarvalue As Integer)
    Public Delegate Sub AbgebrochenEventHandler()
    Public Delegate Sub AktenGefundenEventHandler(clsAkte As clsAkte, llfdNummer As Integer, iaktenjahrgang As Integer, yUnterakte As Byte, saktennummer_zweistelligjahr As String)

    Public Enum RATemporaereFelder
        eAktenkurzbezeichnung = 1
        eAktensachbearbeiter = 2
        eReferat = 4
        eAktenlangbezeichnung = 8
        eMandantAdressnummer = 16
        eMandantBetreff = 32
        eGegnerBetreff = 32
        eRSVBetreff = 64
        eAktenstand = 128
        eAktenKennzeichen = 256
    End Enum
#End Region

    Private m_connectionstring As String = String.Empty
#Region "private Methoden"
    ''' <summary>
    ''' Set only by the constructors, when the runtime setting they read contains "LW".
    ''' </summary>
    Private _WriteResubmissionInfosToLogFile As Boolean = False

    ''' <summary>
    ''' Returns the given file number unchanged on success and an empty string after any failure, so
    ''' callers can test for "" to detect an error.
    ''' </summary>
    Public Function AktennummerermittelUA(ByVal sAktennummer As String) As String
        Dim iAktenjahrgang As Integer
        Dim lLaufendeNummer As Integer
        Dim yUnterakte As Byte
        '*****Aktennummer ermitteln
        ' Aktennummer = (2-stellig)Jahrgang+(5stellig)LlfdNummerHauptakte+(3stellig)LlfdNummerUnterakte
        ' als string mit voranstehenden Nullen (0) übergeben z.B.: 10110000001001 ist die 1.Unterakte des Jahres 2011 für die Hauptakte 100
        Dim lLaufendeNummerUA As Integer = 1
        Dim sSQL As String

        Try

            '++ Aktennumber in Components
            modMain_akten.trenneAkte(sAktennummer, lLaufendeNummer, iAktenjahrgang, yUnterakte, False, True)

            ' erste UA des Jahres als 1 anlegen.
            Using retDr As DbDataReader = AdrAktDS.Fill_Data("select Top 1  ilaufendeNummerUnterakte as LetzteAktenNummer from tblFibuUnterAkte where iaktejahrgangUnterakte=" & SubtractYearOffset(iAktenjahrgang).ToString() & " order by ilaufendeNummerUnterakte desc")

                ' With no sub-file yet for that year the numbering starts at 1; otherwise the
                ' single row from the descending Top 1 query is the highest number, e.g. 7 yields
                ' 8.
                If retDr.HasRows Then
                    While retDr.Read
                        lLaufendeNummerUA = CInt(retDr.Item("LetzteAktenNummer")) + 1
                    End While
                Else
                    lLaufendeNummerUA = 1
                End If
            End Using

            ' The year stored here goes through the same SubtractYearOffset as the lookup above,
            ' so the next lookup for this year finds this row.
            sSQL = "Insert INTO tblFibuUnterAkte(iIDUnterakte,iAktejahrgangUnterakte,ilaufendeNummerUnterakte,iLaufendeNummerHauptakte)"
            sSQL &= "VALUES(" & yUnterakte & "," & SubtractYearOffset(iAktenjahrgang) & "," & lLaufendeNummerUA & "," & lLaufendeNummer & ")"

            AdrAktDS.Fill_Data(sSQL)

            AktennummerermittelUA = sAktennummer

        Catch ex As System.Exception
            ' The error is shown modally and then swallowed, so the caller sees only the empty
            ' return value.
            MsgBox(ex.Message.ToString & vbCrLf & ex.StackTrace.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal Or MsgBoxStyle.Question, "AktennummerermittelUA")
            AktennummerermittelUA = ""

        Finally
            ' Runs on success and on failure, so the connection opened by Fill_Data is closed
            ' either way.
            AdrAktDS.closeConnection()
        End Try
    End Function

    ''' <summary>
    ''' Both the global switch and the existence of the contact-person table must hold; either one
    ''' false means the feature is not used.
    ''' </summary>
    Private Function MehrereAnsprechpartnerZuAktenbeteiligteAufSqlVerwenden() As Boolean
        Return G.IstMehrereAnsprechpartnerZuAktenbeteiligteAufSqlAktiv AndAlso AdrAktDS.tblAktenBeteiligteAnsprechpartner_Exists
    End Function

#End Region

    Public Sub New()
        _RMTrace = Nothing

        If (galvolin.common.ramain.RARuntime.Instance.RADat(268).Contains("LW")) Then
            _WriteResubmissionInfosToLogFile = True
        End If

        AdrAktDS = New AdrrelDS(C_DATABASE, String.Empty, False, False, True)
        _RMTrace = New galvolin.common.xptrace.XPTrace("stm.Akten_SQL", galvolin.common.contracts.XPtraceAssemblyDebug.TraceRAAktenSql)
    End Sub

    Public Sub New(Pool As String)
        _RMTrace = Nothing

        If (galvolin.common.ramain.RARuntime.Instance.RADat(268).Contains("LW")) Then
            _WriteResubmissionInfosToLogFile = True
        End If

        ' A trailing backslash is removed so that "C:\Daten\" compares equal to a data path of
        ' "C:\Daten".
        If (Pool.EndsWith("\")) Then
            Pool = Pool.Substring(0, Pool.Length - 1)
        End If

        ' The comparison ignores case; a pool other than the data path is reduced by RAStripPath,
        ' while the data path itself becomes a single space before it reaches AdrrelDS.
        If (Not Pool.ToLower = galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToLower) Then
            Pool = galvolin.common.ramain.RARuntime.Instance.RAStripPath(Pool)
        Else
            If Pool.ToLower.Equals(galvolin.common.ramain.RARuntime.Instance.RAPlatz.sDatPath.ToLower) Then
                Pool = " "
            Else
                Pool = String.Empty
            End If

        End If

        AdrAktDS = New AdrrelDS(C_DATABASE, Pool, False, False, True)

        _RMTrace = New galvolin.common.xptrace.XPTrace("stm.Akten_SQL", galvolin.common.contracts.XPtraceAssemblyDebug.TraceRAAktenSql)
    End Sub

End Class

Module clsAkteExtensions
    <System.Runtime.CompilerServices.Extension> Public Function ToEmpty(CaseFile As clsAkte, PropertyValue As String) As String
        ' Trims by default; use the three-argument overload to keep surrounding spaces.
        Return ToEmpty(CaseFile, PropertyValue, True)
    End Function
    <System.Runtime.CompilerServices.Extension> Public Function DBNull_ToNothing(clsakte As clsAkte, Value As Object) As Object
        Dim result As Object

        ' Only DBNull.Value is mapped to Nothing; every other value, including Nothing, is
        ' returned as it is.
        If DBNull.Value.Equals(Value) Then
            result = Nothing
        Else
            result = Value
        End If

        Return result
    End Function
    <System.Runtime.CompilerServices.Extension> Public Function ToEmpty(CaseFile As clsAkte, PropertyValue As String, Trim As Boolean) As String
        Dim result As String = String.Empty

        ' Nothing and "" both give String.Empty, so callers never receive Nothing.
        If (Not String.IsNullOrEmpty(PropertyValue)) Then
            ' Trim runs only when a space is at either end, so a value such as "  Akte " becomes
            ' "Akte" and an unpadded value is returned as passed.
            If Trim AndAlso (PropertyValue.StartsWith(" ") OrElse PropertyValue.EndsWith(" ")) Then PropertyValue = PropertyValue.Trim
            result = PropertyValue
        End If

        Return result
    End Function

End Module
